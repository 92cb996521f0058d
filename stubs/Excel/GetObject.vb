' Stand-in for the COM binding of Interaction.GetObject(path): a workbook file is opened as an
' Excel.Workbook. It sits in the global namespace, so VB's name lookup reaches it before the
' Microsoft.VisualBasic import wherever the stand-in is referenced.
Public Module ExcelStandInBinding

    ''' <summary>The workbook stored in PathName (an .xlsx file).</summary>
    Public Function GetObject(ByVal PathName As String) As Object
        Return New Microsoft.Office.Interop.Excel.Workbook(PathName)
    End Function

End Module
