Imports PelneNo = RenvaVo.Utilities
Namespace Controls
Public Class UnitListBox

    Public Event SelectedIndexChanged(sender As Object)
    Private Sub UnitListBox_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' Gives the entry currently selected in lstUnit as text.
    ''' </summary>
    Public Property Unit As String
        Get
            ' With no selection this returns an empty string rather than Nothing, so callers can
            ' use the result without a null check.
            If lstUnit.SelectedItem Is Nothing Then Return ""
            Return lstUnit.SelectedItem.ToString
        End Get
        Set(value As String)
        End Set
    End Property

End Class
End Namespace
