Imports System.ComponentModel

Namespace Controls
Public Class DimArrowheads
    Private ArrowheadNames() As String

    ''' <summary>
    ''' Passes the selected item's arrowhead name, kept in the combo's Tag.
    ''' </summary>
    Event SelectedIndexChanged(value As Object)

    Public Sub New()


        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ArrowheadNames = {"", "_CLOSEDBLANK", "_CLOSED", "_DOT", "_ARCHTICK", "_OBLIQUE", "_OPEN", "_ORIGIN", "_ORIGIN2", "_OPEN90",
            "_OPEN30", "_DOTSMALL", "_DOTBLANK", "_SMALL", "_BOXBLANK", "_BOXFILLED", "_DATUMBLANK", "_DATUMFILLED", "_INTEGRAL", "_NONE"}

    End Sub

    Private Sub SelectedIndexChange(sender As Object, e As EventArgs) Handles lstArrowHead.SelectedIndexChanged
        If lstArrowHead.SelectedIndex > -1 Then
            lstArrowHead.Tag = ArrowheadNames(CInt(lstArrowHead.SelectedItem))
            RaiseEvent SelectedIndexChanged(lstArrowHead.Tag)
        End If

    End Sub

    ''' <summary>
    ''' Rows are 24 pixels so the 20-pixel symbol box fits.
    ''' </summary>
    Private Sub measureItem(sender As Object, e As MeasureItemEventArgs) Handles lstArrowHead.MeasureItem
        e.ItemHeight = 24
    End Sub

    Private Sub drawItem(sender As Object, e As DrawItemEventArgs) Handles lstArrowHead.DrawItem

        ' Lists with one entry or none draw nothing.
        If lstArrowHead.Items.Count <= 1 Then
            Exit Sub
        End If

        If e.Index = -1 Then
            Exit Sub
        End If

        Dim gMain As Graphics = e.Graphics

        ' Box spans x 10 to 95; names start at 120. Items must convert to Integer to index
        ' ArrowheadNames.
        gMain.DrawRectangle(Pens.Black, 10, e.Bounds.Y, 85, 20)

        'Draw the arrowhead symbol, which is actually written in the number.
        'Change font to ISO standard based on font shipped with BraveRen (BraveRen.otf)
        Using SymbolFont As Font = New Font("BraveRen", 13), NameFont As New Font("Arial", 12)
            'Draw number corresponding to mtext symbol.
            gMain.DrawString(ArrowheadNames(CInt(lstArrowHead.Items(e.Index))), SymbolFont, Brushes.Black, 13, e.Bounds.Y + 1)

            gMain.DrawString(CStr(lstArrowHead.Items(e.Index)), NameFont, Brushes.Black, 120, e.Bounds.Y)
        End Using

    End Sub

    Property DimArrow As String
        Set(value As String)
            ' Only an empty value changes the selection.
            If value = "" Then
                lstArrowHead.SelectedIndex = 0
            End If

        End Set

        Get
            Return CStr(lstArrowHead.Tag)
        End Get
    End Property


End Class

End Namespace
