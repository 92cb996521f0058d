Imports PelneNo = RenvaVo.Utilities
Namespace Controls
Public Class UnitListBox

    Public Event SelectedIndexChanged(sender As Object)
    Private Sub UnitListBox_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

    End Sub

    Public Property Unit As String
        Get
            ' Requires a selected item; with none selected, SelectedItem is Nothing and reading
            ' Unit throws.
            Return lstUnit.SelectedItem.ToString
        End Get
        Set(value As String)
        End Set
    End Property

End Class
End Namespace
