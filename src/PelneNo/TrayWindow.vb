' Shows one informational bubble in the AutoCAD status bar tray saying an update check is running
' in the background. Show gets the bubble from CreateBubbleWindow, which wires its handlers first,
' then adds it to the tray and opens it. The Closed handler later takes it back out of the tray.
Option Compare Text
Option Explicit On
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.Windows
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime

Namespace PelneNo
    Public Class TrayWindow

        Public Shared Sub Show()
            Dim tb As TrayItemBubbleWindow = Nothing
            Try
                tb = CreateBubbleWindow()
                tb.IconType = IconType.Information
                tb.TipDepth = 100
                tb.TipText = "STAGbuilder update check is running in the background"
                tb.Title = "STAGbuilder"
                Autodesk.AutoCAD.ApplicationServices.Application.StatusBar.TrayItems.Add(tb)
                tb.ShowClosed()
            Catch ex As System.Exception
                ' On a failure the tray item goes at once; else it stays until its bubble closes.
                Autodesk.AutoCAD.ApplicationServices.Application.StatusBar.TrayItems.Remove(tb)
            End Try
        End Sub

        Private Shared Function CreateBubbleWindow() As TrayItemBubbleWindow
            Dim item As TrayItemBubbleWindow = New TrayItemBubbleWindow()

            ' Every bubble made here gets these handlers before it is added to the tray.
            AddHandler item.MouseDown, AddressOf item_MouseDown
            ' The lambda captures this local bubble, so each bubble's own Closed event removes
            ' exactly that bubble from the tray.
            AddHandler item.Closed, Sub() Autodesk.AutoCAD.ApplicationServices.Application.StatusBar.TrayItems.Remove(item)
            Return item
        End Function

        Private Shared Sub item_MouseDown(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim item As TrayItemBubbleWindow = CType(sender, TrayItemBubbleWindow)
        End Sub
    End Class
End Namespace
