' Wraps a LineWeightListBox as a drop-down editor: when the list reports a selection change it
' closes the drop-down through EditorService, which must be assigned before any selection happens.
Imports System.Windows.Forms.Design
Imports Autodesk.AutoCAD.Colors
Imports acadApp = Autodesk.AutoCAD.ApplicationServices.Application

Namespace Controls

Public Class LineWeightEditor

    Public Property EditorService As IWindowsFormsEditorService

    Public ReadOnly Property LineWeightListbox() As LineWeightListBox
        Get
            Return Me.lwLineWeight
        End Get
    End Property

    Private Sub lwLineWeight_SelectionChanged(nIndex As Long, nWeight As Long) Handles lwLineWeight.SelectionChanged
        Me.EditorService.CloseDropDown()
    End Sub

End Class

End Namespace
