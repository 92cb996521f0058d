' Wraps a ListBox whose rows are drawn as pictures taken from Bibliotheek.sniplijst by row index.
' Each row is as tall as its picture. Owner drawing starts only once the list gets focus.
' Selection changes are passed on as SelectionChanged.
Imports RenvaVo.Resources

Namespace Controls
    Public Class LineTypeListBox
        Public ReadOnly Property Lines As ListBox
            Get
                Return lstLineType
            End Get
        End Property

        Private Sub Lines_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstLineType.SelectedIndexChanged
            ' The event args are Nothing, so handlers must not read e.
            RaiseEvent SelectionChanged(Me, Nothing)
        End Sub

        Public Event SelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Private Sub Lines_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstLineType.GotFocus
            ' Before this the rows use default drawing, so no pictures appear until the list is
            ' focused.
            lstLineType.DrawMode = Windows.Forms.DrawMode.OwnerDrawVariable
        End Sub

        Private Sub lstLineType_MeasureItem(sender As Object, e As System.Windows.Forms.MeasureItemEventArgs) Handles lstLineType.MeasureItem
            ' The index must exist in sniplijst.
            e.ItemHeight = Bibliotheek.sniplijst(e.Index).Bitmap.Size.Height
        End Sub

        Private Sub lstLineType_DrawItem(sender As Object, e As System.Windows.Forms.DrawItemEventArgs) Handles lstLineType.DrawItem
            With e
                ' Rows past Bibliotheek.lijnen, and index -1 (an empty list with focus), are left
                ' undrawn.
                If .Index > Bibliotheek.lijnen OrElse .Index < 0 Then
                    Exit Sub
                End If

                ' With selection disabled, the row gets only its background and no picture.
                If sender.SelectionMode = SelectionMode.None Then
                    .DrawBackground()
                    Exit Sub
                End If

                .DrawBackground()
                If .State And DrawItemState.Selected Then
                    .Graphics.FillRectangle(Brushes.AliceBlue, .Bounds)
                End If
                ' The picture is drawn at its own size from the row's top-left corner, over any
                ' AliceBlue fill.
                .Graphics.DrawImageUnscaled(Bibliotheek.sniplijst(.Index).Bitmap, .Bounds)
            End With
        End Sub
    End Class

End Namespace
