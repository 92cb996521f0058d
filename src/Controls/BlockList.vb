' Raises SelectedBlockName with the list box's text when the user commits a selection in
' lstBlockList.
Imports Autodesk.AutoCAD.DatabaseServices

Namespace Controls
Public Class BlockList
	Public Event SelectedBlockName(ByVal blockName As String)

	Private Sub lstBlockList_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstBlockList.SelectionChangeCommitted
		RaiseEvent SelectedBlockName(lstBlockList.Text)
	End Sub
End Class
End Namespace
