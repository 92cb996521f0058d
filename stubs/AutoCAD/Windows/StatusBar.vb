' Stand-in for AutoCAD's .NET API: the application's status bar with its tray items.
Namespace Autodesk.AutoCAD.Windows
    Public Enum IconType
        Information
    End Enum

    Public Class TrayItem
    End Class

    Public Class TrayItemCollection
        Inherits System.Collections.ObjectModel.Collection(Of TrayItem)
    End Class

    Public Class StatusBar
        Public ReadOnly Property TrayItems As New TrayItemCollection
    End Class

    ''' <summary>A tray bubble; showing it logs "Title: TipText" to ShownLog.</summary>
    Public Class TrayItemBubbleWindow
        Inherits TrayItem

        ''' <summary>What every bubble showed, oldest first; a caller reads and clears it.</summary>
        Public Shared ReadOnly Property ShownLog As New List(Of String)

        Public Event MouseDown As EventHandler
        Public Event Closed As EventHandler

        Public Property IconType As IconType
        Public Property TipDepth As Integer
        Public Property TipText As String
        Public Property Title As String

        Public Sub ShowClosed()
            ShownLog.Add(Title & ": " & TipText)
        End Sub

        ''' <summary>The user closes the bubble.</summary>
        Public Sub Close()
            RaiseEvent Closed(Me, EventArgs.Empty)
        End Sub
    End Class
End Namespace
