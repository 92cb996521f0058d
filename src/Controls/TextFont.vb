Namespace Controls
Public Class TextFont

    Private Sub lstFonts_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstFonts.SelectedIndexChanged

    End Sub

    ' set displayed FontName 
    Public Property FontName() As String
        Get
            If lstFonts.SelectedIndex = -1 Then Return lstFonts.Text
            Return lstFonts.Items(lstFonts.SelectedIndex)
        End Get
        Set(ByVal FontName As String)
            ' Renames the selected entry in place instead of selecting another entry; with none
            ' selected, the name is shown in the box.
            If lstFonts.SelectedIndex = -1 Then
                lstFonts.Text = FontName
            Else
                lstFonts.Items(lstFonts.SelectedIndex) = FontName
            End If
        End Set
    End Property


End Class
End Namespace
