' Reads the active worksheet of an Excel workbook through COM interop into a DataTable. The table
' gets one column per used sheet column, and the first of these is an Int32 column named
' IsCellImage. Each Load overload first replaces m_Data with a new table. It then works out the
' header offset from the used-range address and copies each sheet row below the header into a new
' DataRow, passing every cell through DBNullToNothing. The three-argument overload reads only a
' window of rows. Any exception is shown in a message box and makes Load return False; Data
' exposes the latest table.
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports Excel = Microsoft.Office.Interop.Excel
Imports ExcelApp = Microsoft.Office.Interop

Namespace CommonUtils
Public Class ExcelData
    Private m_sExcelPath As String
    ''' <summary>
    ''' Rebuilt from scratch by every Load call and exposed read-only through Data; it stays Nothing
    ''' until Load runs.
    ''' </summary>
    Private m_Data As DataTable
    Public Sub New()
    End Sub

    ''' <summary>
    ''' The Boolean result of Load is discarded here, so a failed load shows only the message box
    ''' and leaves a partial table in Data.
    ''' </summary>
    Public Sub New(ByVal sExcelPath As String)
        Load(sExcelPath)
    End Sub

    Public ReadOnly Property Data As DataTable
        Get
            Return m_Data
        End Get
    End Property

    ''' <summary>Загрузка екселя</summary>
    ''' <param name="sExcelPath">Путь на Excel -читалката</param>
    Public Function Load(ByVal sExcelPath As String) As Boolean

        ' The table is replaced before the Try, so if an exception occurs, Data keeps whatever
        ' columns and rows were added before it.
        m_Data = New DataTable

        Try

            Dim dcIsCellImage As New DataColumn
            Dim oRowValues As Object
            ' en-US parsing means a period is the decimal separator.
            Dim oCulture As New System.Globalization.CultureInfo("en-US") 'You should locate the correct LOCALE code

            With dcIsCellImage
                .DataType = System.Type.GetType("System.Int32")
                .AllowDBNull = True
                .ColumnName = "IsCellImage"
                .ReadOnly = False
                .Unique = False
            End With
            m_Data.Columns.Add(dcIsCellImage)

            ' Given a file path, GetObject returns the workbook for that file through COM.
            Dim book As ExcelApp.Excel.Workbook = CType(GetObject(sExcelPath), ExcelApp.Excel.Workbook)
            ' Only the active sheet is read.
            Dim sheet As ExcelApp.Excel.Worksheet = book.Worksheets(book.ActiveSheet.Name)

            Dim NumberOfColumns As Integer = sheet.UsedRange.Columns.Count
            Dim NumberOfRows As Integer = sheet.UsedRange.Rows.Count
            ' One table column for each sheet column; the first is IsCellImage.
            For c = 2 To NumberOfColumns : m_Data.Columns.Add() : Next

            ' AddressLocal is an absolute range such as "$A$1:$D$20".
            Dim sUsedRange As String = sheet.UsedRange.AddressLocal

            ' R1 and R2 use the same pattern, which matches only the last cell reference of the
            ' address because of the end anchor. For "$A$1:$D$20" both capture row 20, so
            ' nHeaderLines = 20 - 20 + 1 = 1. Without a match, nHeaderLines stays 0.
            Dim R1, R2 As New Regex("\$\w+\$(?<row>\d+)$") 'header
            Dim mc1, mc2 As MatchCollection, nHeaderLines As Integer = 0

            mc1 = R1.Matches(sUsedRange) : mc2 = R2.Matches(sUsedRange)
            If mc1.Count > 0 Then nHeaderLines = Integer.Parse(mc1(0).Groups("row").Value)
            If mc2.Count > 0 Then nHeaderLines = nHeaderLines - Integer.Parse(mc2(0).Groups("row").Value) + 1

            ' With nHeaderLines = 1 and NumberOfRows = 20, r runs from 1 to 19, which reads sheet
            ' rows 2 to 20.
            For r = nHeaderLines To NumberOfRows - 1

                ' Reading Value on a whole row returns a two-dimensional 1-based array with a
                ' single row, so cells are addressed as (1, c).
                oRowValues = sheet.Rows(r + 1).Value
                Dim currRow As DataRow = m_Data.NewRow()
                Dim arrRowValues(,) As Object

                arrRowValues = oRowValues

                For c = 1 To NumberOfColumns

                    ' A new array is made for each column, and only its element c - 1 is used as
                    ' scratch for the current cell.
                    Dim objCSVRow(c) As Object

                    ' DBNullToNothing returns a String, so every cell value arrives as text, or as
                    ' Nothing for DBNull. Nothing cells are skipped below and keep the row's
                    ' default null.
                    objCSVRow(c - 1) = DBNullToNothing(arrRowValues(1, c))

                    If Not objCSVRow(c - 1) Is Nothing Then

                        ' Columns added with Columns.Add() have the String type, and IsCellImage
                        ' is Int32. The typed branches below therefore act only on columns whose
                        ' type has been changed to one of these.
                        Select Case m_Data.Columns(c - 1).DataType.ToString

                            Case Is = "System.DateTime"
                                objCSVRow(c - 1) = System.DBNull.Value
                            Case Is = "System.Int64"
                                objCSVRow(c - 1) = Int64.Parse(objCSVRow(c - 1), oCulture)
                            Case Is = "System.Double"
                                If InStr(objCSVRow(c - 1), ".") > 0 Then
                                    objCSVRow(c - 1) = Double.Parse(Replace(objCSVRow(c - 1), ",", "."), oCulture)
                                Else
                                    objCSVRow(c - 1) = Double.Parse(objCSVRow(c - 1), oCulture)
                                End If

                        End Select

                        ' Sheet column c goes to table column c - 1, so sheet column 1 lands in
                        ' IsCellImage. A value there that cannot convert to Int32 throws, and the
                        ' Catch handles it.
                        currRow(c - 1) = objCSVRow(c - 1)

                    End If

                Next
                ' This skips r = 0, so when the header regex finds nothing, sheet row 1 is read
                ' but not added.
                If r > 0 Then m_Data.Rows.Add(currRow)
            Next
            Return True
        Catch ex As Exception
            ' The error is reported to the user instead of being thrown, so callers learn of
            ' failure only through the False result.
            MsgBox(ex.StackTrace & " " & ex.ToString)
            Return False


        End Try

    End Function

    ''' <summary>Загрузка екселя</summary>
    ''' <param name="sExcelPath">Път на Excel -читалката</param>
    Public Function Load(ByVal sExcelPath As String, ByVal nStartRow As Long, ByVal nMaxrows As Long) As Boolean

        m_Data = New DataTable

        Try

            Dim dcIsCellImage As New DataColumn
            Dim oRowValues As Object
            Dim oCulture As New System.Globalization.CultureInfo("en-US") 'You should locate the correct LOCALE code

            With dcIsCellImage
                .DataType = System.Type.GetType("System.Int32")
                .AllowDBNull = True
                .ColumnName = "IsCellImage"
                .ReadOnly = False
                .Unique = False
            End With
            m_Data.Columns.Add(dcIsCellImage)

            Dim book As ExcelApp.Excel.Workbook = CType(GetObject(sExcelPath), ExcelApp.Excel.Workbook)
            Dim sheet As ExcelApp.Excel.Worksheet = book.Worksheets(book.ActiveSheet.Name)

            Dim NumberOfColumns As Integer = sheet.UsedRange.Columns.Count
            ' Sheet rows nStartRow to nStartRow + nMaxrows - 1 are read, never past the used range;
            ' nMaxrows of zero or less reads to the end of the used range.
            Dim NumberOfRows As Integer = If(nMaxrows > 0, Math.Min(nStartRow - 1 + nMaxrows, sheet.UsedRange.Rows.Count), sheet.UsedRange.Rows.Count)
            ' One table column for each sheet column; the first is IsCellImage.
            For c = 2 To NumberOfColumns : m_Data.Columns.Add() : Next

            Dim sUsedRange As String = sheet.UsedRange.AddressLocal

            Dim R1, R2 As New Regex("\$\w+\$(?<row>\d+)$") 'header
            Dim mc1, mc2 As MatchCollection, nHeaderLines As Integer = 0

            mc1 = R1.Matches(sUsedRange) : mc2 = R2.Matches(sUsedRange)
            If mc1.Count > 0 Then nHeaderLines = Integer.Parse(mc1(0).Groups("row").Value)
            ' As in the other overload, sheet row 1 (the header) is never read.
            If mc2.Count > 0 Then nHeaderLines = nHeaderLines - Integer.Parse(mc2(0).Groups("row").Value) + 1

            ' For example, with nStartRow = 10, nMaxrows = 5 and 100 used rows, NumberOfRows is 14
            ' and r runs from 9 to 13, which reads sheet rows 10 to 14.
            For r = Math.Max(nHeaderLines, nStartRow - 1) To NumberOfRows - 1

                oRowValues = sheet.Rows(r + 1).Value
                Dim currRow As DataRow = m_Data.NewRow()
                Dim arrRowValues(,) As Object

                arrRowValues = oRowValues

                For c = 1 To NumberOfColumns

                    Dim objCSVRow(c) As Object

                    objCSVRow(c - 1) = DBNullToNothing(arrRowValues(1, c))

                    If Not objCSVRow(c - 1) Is Nothing Then

                        Select Case m_Data.Columns(c - 1).DataType.ToString

                            Case Is = "System.DateTime"
                                objCSVRow(c - 1) = System.DBNull.Value
                            Case Is = "System.Int64"
                                objCSVRow(c - 1) = Int64.Parse(objCSVRow(c - 1), oCulture)
                            Case Is = "System.Double"
                                If InStr(objCSVRow(c - 1), ".") > 0 Then
                                    objCSVRow(c - 1) = Double.Parse(Replace(objCSVRow(c - 1), ",", "."), oCulture)
                                Else
                                    objCSVRow(c - 1) = Double.Parse(objCSVRow(c - 1), oCulture)
                                End If

                        End Select

                        currRow(c - 1) = objCSVRow(c - 1)

                    End If

                Next
                If r > 0 Then m_Data.Rows.Add(currRow)
            Next
            Return True
        Catch ex As Exception
            MsgBox(ex.StackTrace & " " & ex.ToString)
            Return False


        End Try

    End Function

    ''' <summary>
    ''' Any value other than DBNull is returned through an implicit conversion to String.
    ''' </summary>
    Private Function DBNullToNothing(ByVal oValue As Object) As String
        If oValue Is System.DBNull.Value Then
            Return Nothing
        Else
            Return oValue
        End If

    End Function
    Public Function Save() As Boolean


    End Function

    ''' <summary> converts column number to excel column
    ''' </summary>
    Private Function ColumnNumberToName(ByVal iCol As Integer) As String
        ' Only 1 to 26 map to a single letter: Chr(iCol + 64) turns 3 into Chr(67), "C". Any other
        ' index throws.
        If (iCol >= 1 And iCol <= 26) Then
            Return Chr(iCol + 64)
        Else
            Throw New ArgumentOutOfRangeException("Excel column index out of range: " & iCol)
        End If
    End Function

End Class
End Namespace
