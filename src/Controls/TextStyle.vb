' Relays each selection change in the text style list to the host of this control, through its own
' SelectedTextStyle event.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Imports PelneNo = RenvaVo.Utilities
Imports StagCFG = RenvaVo.Config

Namespace Controls
Public Class TextStyle

    ' Custom Event for the combo change event
    Public Event SelectedTextStyle(sender As Object)

    Private Sub TextStyle_Load(sender As Object, e As EventArgs) Handles MyBase.Load


    End Sub

    Private Sub lstTextStyle_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstTextStyle.SelectedIndexChanged
        ' The list, not this control, is passed as sender, so handlers read the chosen style from
        ' that list.
        RaiseEvent SelectedTextStyle(sender)
    End Sub
End Class
End Namespace
