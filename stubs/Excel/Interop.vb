' Stand-in for Microsoft.Office.Interop.Excel: the members that CommonUtils.Excel and ExcelData call,
' reading real .xlsx workbooks through ClosedXML.
Imports ClosedXML.Excel

Namespace Microsoft.Office.Interop.Excel

    ''' <summary>The Excel application, made by CreateObject("Excel.Application").</summary>
    <System.Runtime.InteropServices.ProgId("Excel.Application")>
    Public Class Application
    End Class

    ''' <summary>A workbook read from an .xlsx file.</summary>
    Public Class Workbook
        Private ReadOnly m_Book As XLWorkbook

        Friend Sub New(ByVal sPath As String)
            m_Book = New XLWorkbook(sPath)
        End Sub

        Public ReadOnly Property Worksheets As Sheets
            Get
                Return New Sheets(m_Book)
            End Get
        End Property

        ''' <summary>The sheet whose tab is active when the file was saved, else the first one.</summary>
        Public ReadOnly Property ActiveSheet As Worksheet
            Get
                Dim oSheet As IXLWorksheet = m_Book.Worksheets.FirstOrDefault(Function(s) s.TabActive)
                Return New Worksheet(If(oSheet, m_Book.Worksheet(1)))
            End Get
        End Property
    End Class

    Public Class Sheets
        Private ReadOnly m_Book As XLWorkbook

        Friend Sub New(ByVal oBook As XLWorkbook)
            m_Book = oBook
        End Sub

        ''' <summary>A sheet by its name.</summary>
        Default Public ReadOnly Property Item(ByVal Index As Object) As Worksheet
            Get
                Return New Worksheet(m_Book.Worksheet(CStr(Index)))
            End Get
        End Property
    End Class

    Public Class Worksheet
        Private ReadOnly m_Sheet As IXLWorksheet

        Friend Sub New(ByVal oSheet As IXLWorksheet)
            m_Sheet = oSheet
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return m_Sheet.Name
            End Get
        End Property

        ''' <summary>The block from the first to the last cell with content; A1 on an empty sheet.</summary>
        Public ReadOnly Property UsedRange As Range
            Get
                Dim oUsed As IXLRange = m_Sheet.RangeUsed()
                If oUsed Is Nothing Then Return New Range(m_Sheet, 1, 1, 1, 1, Range.Unit.Cells)
                Return New Range(m_Sheet, oUsed.FirstRow.RowNumber, oUsed.FirstColumn.ColumnNumber,
                                 oUsed.LastRow.RowNumber, oUsed.LastColumn.ColumnNumber, Range.Unit.Cells)
            End Get
        End Property

        ''' <summary>Every row of the sheet; Rows(n) is sheet row n across all columns.</summary>
        Public ReadOnly Property Rows As Range
            Get
                Return New Range(m_Sheet, 1, 1, XLHelper.MaxRowNumber, XLHelper.MaxColumnNumber, Range.Unit.Rows)
            End Get
        End Property
    End Class

    ''' <summary>A block of cells, seen as cells, as rows or as columns.</summary>
    Public Class Range
        Friend Enum Unit
            Cells
            Rows
            Columns
        End Enum

        Private ReadOnly m_Sheet As IXLWorksheet
        Private ReadOnly m_nFirstRow, m_nFirstColumn, m_nLastRow, m_nLastColumn As Integer
        Private ReadOnly m_Unit As Unit

        Friend Sub New(ByVal oSheet As IXLWorksheet, ByVal nFirstRow As Integer, ByVal nFirstColumn As Integer,
                       ByVal nLastRow As Integer, ByVal nLastColumn As Integer, ByVal eUnit As Unit)
            m_Sheet = oSheet
            m_nFirstRow = nFirstRow : m_nFirstColumn = nFirstColumn
            m_nLastRow = nLastRow : m_nLastColumn = nLastColumn
            m_Unit = eUnit
        End Sub

        Public ReadOnly Property Rows As Range
            Get
                Return New Range(m_Sheet, m_nFirstRow, m_nFirstColumn, m_nLastRow, m_nLastColumn, Unit.Rows)
            End Get
        End Property

        Public ReadOnly Property Columns As Range
            Get
                Return New Range(m_Sheet, m_nFirstRow, m_nFirstColumn, m_nLastRow, m_nLastColumn, Unit.Columns)
            End Get
        End Property

        ''' <summary>The number of rows, columns or cells, as the range is seen.</summary>
        Public ReadOnly Property Count As Integer
            Get
                Dim nRows As Integer = m_nLastRow - m_nFirstRow + 1
                Dim nColumns As Integer = m_nLastColumn - m_nFirstColumn + 1
                Select Case m_Unit
                    Case Unit.Rows : Return nRows
                    Case Unit.Columns : Return nColumns
                    Case Else : Return nRows * nColumns
                End Select
            End Get
        End Property

        ''' <summary>The n-th row, counted from 1.</summary>
        Default Public ReadOnly Property Item(ByVal Index As Object) As Range
            Get
                Dim n As Integer = CInt(Index) - 1
                Return New Range(m_Sheet, m_nFirstRow + n, m_nFirstColumn, m_nFirstRow + n, m_nLastColumn, Unit.Cells)
            End Get
        End Property

        ''' <summary>The absolute address, e.g. "$A$1:$F$20", or "$B$3" for one cell.</summary>
        Public ReadOnly Property AddressLocal As String
            Get
                Dim sFirst As String = "$" & XLHelper.GetColumnLetterFromNumber(m_nFirstColumn) & "$" & m_nFirstRow
                If m_nFirstRow = m_nLastRow AndAlso m_nFirstColumn = m_nLastColumn Then Return sFirst
                Return sFirst & ":$" & XLHelper.GetColumnLetterFromNumber(m_nLastColumn) & "$" & m_nLastRow
            End Get
        End Property

        ''' <summary>
        ''' One cell gives its value; a block gives a 1-based (row, column) array, with Nothing for
        ''' empty cells.
        ''' </summary>
        Public ReadOnly Property Value As Object
            Get
                If m_nFirstRow = m_nLastRow AndAlso m_nFirstColumn = m_nLastColumn Then
                    Return CellValue(m_Sheet.Cell(m_nFirstRow, m_nFirstColumn))
                End If
                Dim arrValues(,) As Object = CType(System.Array.CreateInstance(GetType(Object),
                    New Integer() {m_nLastRow - m_nFirstRow + 1, m_nLastColumn - m_nFirstColumn + 1},
                    New Integer() {1, 1}), Object(,))
                For Each oCell As IXLCell In m_Sheet.Range(m_nFirstRow, m_nFirstColumn, m_nLastRow, m_nLastColumn).CellsUsed()
                    arrValues(oCell.Address.RowNumber - m_nFirstRow + 1, oCell.Address.ColumnNumber - m_nFirstColumn + 1) = CellValue(oCell)
                Next
                Return arrValues
            End Get
        End Property

        Private Shared Function CellValue(ByVal oCell As IXLCell) As Object
            Dim oValue As XLCellValue = oCell.Value
            Select Case oValue.Type
                Case XLDataType.Boolean : Return oValue.GetBoolean()
                Case XLDataType.Number : Return oValue.GetNumber()
                Case XLDataType.Text : Return oValue.GetText()
                Case XLDataType.DateTime : Return oValue.GetDateTime()
                Case XLDataType.TimeSpan : Return oValue.GetTimeSpan().TotalDays
                Case XLDataType.Error : Return oValue.GetError().ToString()
                Case Else : Return Nothing
            End Select
        End Function
    End Class

End Namespace
