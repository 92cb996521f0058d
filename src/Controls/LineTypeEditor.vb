' Hosts a line type list box, exposing it read-only, beside an editor service handle that this
' class only stores and returns.
Namespace Controls
Public Class LineTypeEditor
    Private m_EditorService As System.Windows.Forms.Design.IWindowsFormsEditorService

    Public Property EditorService() As System.Windows.Forms.Design.IWindowsFormsEditorService
        Set(ByVal value As System.Windows.Forms.Design.IWindowsFormsEditorService)
            m_EditorService = value
        End Set
        Get
            Return m_EditorService
        End Get
    End Property

    Public ReadOnly Property LineTypeListbox As RenvaVo.Components.Controls.LineTypeListBox
        Get
            Return lwLineType
        End Get
    End Property

    ''' <summary>
    ''' Applies a fixed row height of 14 and a single-column layout to the inner list.
    ''' </summary>
    Private Sub lnType_Resize(ByVal newWidth As Long, ByVal newHeight As Long)

        lwLineType.Lines.ItemHeight = 14
        lwLineType.Lines.MultiColumn = False

    End Sub
End Class
End Namespace
