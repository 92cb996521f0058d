' Wraps a size list, forwards its selection changes and gives the chosen size as a number.
Imports System.Windows.Forms

Namespace Controls
Public Class TextSize

    ' Occurs when the selected index changes
    Public Event SelectedIndexChanged(sender As Object, e As EventArgs)

    Private Sub lstTextSize_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstTextSize.SelectedIndexChanged
        ' The sender passed on is the inner list, not this control.
        RaiseEvent SelectedIndexChanged(sender, e)
    End Sub

    ' set TextSize as value
    Public Property aq() As Double
        Get
            ' With no entry selected this reads 0, even after the setter has written Text.
            If lstTextSize.SelectedIndex = -1 Then Return 0
            Return lstTextSize.Items(lstTextSize.SelectedIndex)
        End Get
        Set(TextSize As Double)
            lstTextSize.Text = TextSize
        End Set
    End Property

End Class
End Namespace
