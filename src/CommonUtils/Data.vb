Option Strict On
Option Explicit On

Imports System.Data.OleDb
Imports System.Diagnostics
Imports System.Windows.Forms
Imports RenvaVo.Components.CommonUtils

Namespace CommonUtils

    ''' <summary>
    ''' Shared helpers that read DataRow fields with a fallback for missing values, and that fill a
    ''' ComboBox from a query.
    ''' </summary>
    Public Class Data

        ''' <summary>
        ''' Each CheckNull overload returns the fallback when the field holds DBNull or Nothing, and
        ''' otherwise converts the field to the fallback's type. The type of the fallback argument
        ''' chooses the overload: CheckNull(row, "Name", "") returns "" for a null Name. A value
        ''' that cannot be converted, such as text in a Long field, throws.
        ''' </summary>
        Public Shared Function CheckNull(ByRef drRow As DataRow, ByVal sField As String, ByVal sError As String) As String
            If IsDBNull(drRow(sField)) OrElse drRow(sField) Is Nothing Then Return sError Else Return CStr(drRow(sField))
        End Function
        Public Shared Function CheckNull(ByRef drRow As DataRow, ByVal sField As String, ByVal nError As Long) As Long
            If IsDBNull(drRow(sField)) OrElse drRow(sField) Is Nothing Then Return nError Else Return CLng(drRow(sField))
        End Function
        Public Shared Function CheckNull(ByRef drRow As DataRow, ByVal sField As String, ByVal dError As Double) As Double
            If IsDBNull(drRow(sField)) OrElse drRow(sField) Is Nothing Then Return dError Else Return CDbl(drRow(sField))
        End Function
        Public Shared Function CheckNull(ByRef drRow As DataRow, ByVal sField As String, ByVal dtError As Date) As Date
            If IsDBNull(drRow(sField)) OrElse drRow(sField) Is Nothing Then Return dtError Else Return CDate(drRow(sField))
        End Function
        Public Shared Function CheckNull(ByRef drRow As DataRow, ByVal sField As String, ByVal bError As Boolean) As Boolean
            If IsDBNull(drRow(sField)) OrElse drRow(sField) Is Nothing Then Return bError Else Return CBool(drRow(sField))
        End Function


        ''' <summary>
        ''' Runs sSQL and appends one ListboxItem per row, without clearing existing items.
        ''' sTextField supplies both the display and text data, and sItemData becomes the Long item
        ''' data. Returns the number of rows, or 0 on any exception.
        ''' </summary>
        Public Shared Function GetSQLTabelToListbox(ByRef cDatabase As Database, ByRef lstListbox As ComboBox,
                                                    ByVal sSQL As String, ByVal sItemData As String, ByVal sTextField As String) As Long
            Dim drRow As DataRow
            Dim dsDataSet As DataSet
            Dim daAdapter As OleDbDataAdapter

            Try

                cDatabase.OpenConnection()

                ' Open the table, according to the passed SQL string
                ' This allows flexibility so you can restrict the table significantly
                daAdapter = New OleDbDataAdapter(sSQL, cDatabase.Connection)

                ' Now add this to our data set.
                dsDataSet = New DataSet
                ' The DataSet is new, so the "DATA" table filled here is Tables(0) below.
                daAdapter.Fill(dsDataSet, "DATA")
                For Each drRow In dsDataSet.Tables(0).Rows
                    ' A DBNull in either column makes CStr or CLng throw. The Catch below then
                    ' returns 0, but items already added stay in the list.
                    lstListbox.Items.Add(New ListboxItem(CStr(drRow.Item(sTextField)), CLng(drRow.Item(sItemData)), CStr(drRow.Item(sTextField))))
                Next drRow

                cDatabase.CloseConnection()

            Catch ex As System.Exception
                ' Failures are reported only through Trace, so callers see just the 0 result.
                Trace.WriteLine("Data.GetSQLTableToListbox; " & ex.Message)
                cDatabase?.Close()
                Return 0
            End Try

            ' On success this count equals the number of items added by this call.
            Return CLng(dsDataSet.Tables(0).Rows.Count())

        End Function


    End Class

End Namespace
