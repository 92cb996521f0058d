Namespace Controls
Public Class TextFont

    Private Sub lstFonts_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstFonts.SelectedIndexChanged

    End Sub

    ' set displayed FontName 
    Public Property FontName() As String
        Get
            Return lstFonts.Items(lstFonts.SelectedIndex)
        End Get
        Set(ByVal FontName As String)
            ' Renames the selected entry in place instead of selecting another entry.
            lstFonts.Items(lstFonts.SelectedIndex) = FontName
        End Set
    End Property


End Class
End Namespace
