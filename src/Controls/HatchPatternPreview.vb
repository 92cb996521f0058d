' Previews one hatch pattern in a picture box: setting the pattern name or library path stores it
' and redraws at once, and loading the control creates the bitmap the drawing goes into.
Namespace Controls
Public Class HatchPatternPreview
    Private m_Width As Integer
    Private m_Height As Integer
    Private m_sHatch As String
    Private m_sPath As String
    Private m_Lib As HashSet(Of RenvaVo.Components.Controls.HatchDefinition)

    Public Property sHatch As String
        Get
            Return m_sHatch
        End Get
        Set(ByVal value As String)
            m_sHatch = value
            ReDraw()
        End Set
    End Property
    Public Property sPath As String
        Get
            Return m_sPath
        End Get
        Set(ByVal value As String)
            m_sPath = value
            ReDraw()
        End Set
    End Property
    Public Sub ReDraw()

        ' In Visual Basic a Nothing string equals "", so an unset path skips loading and only
        ' repaints what the bitmap already holds.
        If m_sPath <> "" Then
            ' The library file is read again on every redraw, even when only the pattern name
            ' changed.
            m_Lib = RenvaVo.Components.HatchLst.LoadLstFile(m_sPath).Definitions
            RenvaVo.Components.HatchPatternImage.DrawHatchToBitmap(Pic.Image, m_sHatch, m_Lib)
            Pic.Invalidate()
        Else
            Pic.Invalidate()
        End If

    End Sub
    ''' <summary>
    ''' The bitmap is made once here, at the picture box size at load, and the pattern set before
    ''' is drawn into it.
    ''' </summary>
    Private Sub HatchPatternPreview_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Pic.Image = New Bitmap(Pic.Width, Pic.Height)
        ReDraw()
    End Sub

End Class
End Namespace
