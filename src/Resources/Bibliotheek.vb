Namespace Global.RenvaVo.Resources
    ''' <summary>
    ''' The linetype previews that LineTypeListBox draws: a caller fills sniplijst, one member per
    ''' list row in the same order, and sets lijnen to the last row that is drawn.
    ''' </summary>
    Public NotInheritable Class Bibliotheek
        Public Shared sniplijst As New List(Of RenvaVo.Components.Controls.LineTypeMember)
        Public Shared lijnen As Integer = -1
    End Class
End Namespace
