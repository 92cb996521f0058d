' Hosts a color list box inside a property-grid drop-down and closes that drop-down through the
' editor service the caller assigns, as soon as the list's selection changes. While EditorService
' is Nothing, selection changes close nothing. ColorListbox exposes the inner list so the caller
' can read the chosen value after the drop-down closes.
Imports RenvaVo
Imports RenvaVo.Components.Controls
Imports RenvaVo.Common
Imports System.ComponentModel
Imports Autodesk.AutoCAD.Windows
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.ApplicationServices

Namespace Controls
Public Class ColorEditor
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private _editorService As System.Windows.Forms.Design.IWindowsFormsEditorService

    Private Sub ColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lwColor.SelectionChanged
        If Not EditorService Is Nothing Then

            EditorService.CloseDropDown()
        End If

    End Sub


    Public Property EditorService() As System.Windows.Forms.Design.IWindowsFormsEditorService
        Get
            Return _editorService
        End Get
        Set(ByVal Value As System.Windows.Forms.Design.IWindowsFormsEditorService)
            _editorService = Value
        End Set
    End Property

    Public ReadOnly Property ColorListbox() As ColorListBox
        Get
            Return lwColor
        End Get

    End Property

End Class

End Namespace
