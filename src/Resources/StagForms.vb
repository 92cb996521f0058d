Imports System.Windows.Forms

Namespace Global.RenvaVo.Resources
    ''' <summary>
    ''' Message boxes and exception texts shown to the user.
    ''' </summary>
    Public Module StagForms
        ' Each kind is the icon the box shows.
        Public Enum messageBoxType
            err = MessageBoxIcon.Error
        End Enum

        Public Function ShowMsgBox(ByVal sText As String, ByVal eType As messageBoxType, ByVal sCaption As String) As DialogResult
            Return MessageBox.Show(sText, sCaption, MessageBoxButtons.OK, CType(eType, MessageBoxIcon))
        End Function

        Public NotInheritable Class LogFormating
            ''' <summary>
            ''' The exception's type, message and stack trace, then those of each inner exception.
            ''' </summary>
            Public Shared Function exceptExt(ByVal ex As Exception) As String
                Dim sb As New Text.StringBuilder()
                Do While ex IsNot Nothing
                    sb.AppendLine(ex.GetType().FullName & ": " & ex.Message).AppendLine(ex.StackTrace)
                    ex = ex.InnerException
                Loop
                Return sb.ToString()
            End Function
        End Class
    End Module
End Namespace
