Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.Diagnostics

Namespace CommonUtils

    Public Class UpdateTable
        Inherits System.Data.DataTable

        '----------------------------------------------------------------------------------------------------------
        ' Local variables for class components
        Private daAdapter As OleDbDataAdapter
        Private cbCommandBuilder As OleDbCommandBuilder
        Private sTableName As String
        Private bDispose As Boolean

        '----------------------------------------------------------------------------------------------------------
        ' PROPERTY PROCEDURES @@ these allow access to variables that are dimensioned in this module.
        Public ReadOnly Property Adapter() As OleDbDataAdapter
            Get
                Return daAdapter
            End Get
        End Property
        Public ReadOnly Property SQL() As String
            Get
                Return sTableName
            End Get
        End Property

        '----------------------------------------------------------------------------------------------------------
        ' UpdateTable --
        ' Insert a DataTable into this class with the option of updating back after (since class is derived
        ' from DataTable!)
        Public Sub New(ByRef cDatabase As Database, ByVal sSQL As String, ByVal sKey As String)
            Me.New(cDatabase, sSQL, New String() {sKey}, New String() {}, New Object() {})
        End Sub

        '----------------------------------------------------------------------------------------------------------
        ' UpdateTable --
        ' With one key and optional extra parameters
        Public Sub New(ByRef cDatabase As Database, ByVal sSQL As String, ByVal sKey As String,
                       ByRef sParameters() As String, ByRef vValues() As Object)
            Me.New(cDatabase, sSQL, New String() {sKey}, sParameters, vValues)
        End Sub

        '----------------------------------------------------------------------------------------------------------
        ' UpdateTableNth --
        ' With N keys
        Public Sub New(ByRef cDatabase As Database, ByVal sSQL As String, ByRef sKeys() As String)
            Me.New(cDatabase, sSQL, sKeys, New String() {}, New Object() {})
        End Sub

        '----------------------------------------------------------------------------------------------------------
        ' UpdateTableNth --
        ' With N keys and optional extra parameters
        Public Sub New(ByRef cDatabase As Database, ByVal sSQL As String, ByRef sKeys() As String,
                       ByRef sParameters() As String, ByRef vValues() As Object)
            Dim nCount As Long
            Dim sSQLStripped As String
            Dim loopCounter As Integer

            If InStr(1, sSQL, "SELECT", CompareMethod.Text) = 0 Then
                ' A table name has been passed, so convert it into a 'SELECT * FROM'... instead
                sSQLStripped = sSQL
                sSQL = "SELECT * FROM [" + sSQL + "]"
            Else
                ' A full select command line has been passed, usually for optimisation.
                ' Try to get the table name from it.
                sSQLStripped = ""
                If InStr(1, sSQL, "FROM", CompareMethod.Text) > 0 Then
                    sSQLStripped = Replace(sSQL.Substring(InStr(1, sSQL, "FROM", CompareMethod.Text) + 4), "[", "")
                    sSQLStripped = Replace(sSQLStripped, "]", "")
                End If
            End If


            ' Open the table, according to the passed SQL string
            ' This allows flexibility so you can restrict the table significantly
            nCount = OpenAdapterNth(cDatabase, sSQL, sParameters, vValues)
            sTableName = sSQLStripped  ' Used in an 'update', so we need the original FROM table!

            ' Parameters passed
            Me.BeginLoadData()
            nCount = CLng(daAdapter.Fill(Me))

            If sKeys.Length > 0 AndAlso Len(sKeys(0)) > 0 Then
                ' If a key is passed, set it up
                ' Makes an array for the DataTable.PrimaryKey
                Dim dcKey(sKeys.Length - 1) As System.Data.DataColumn

                For loopCounter = 0 To dcKey.Length() - 1
                    dcKey(loopCounter) = Me.Columns(sKeys(loopCounter))
                Next

                Me.BeginInit()
                Me.PrimaryKey = dcKey
                Me.EndInit()
            End If
            Me.EndLoadData()
        End Sub

        '----------------------------------------------------------------------------------------------------------
        ' OpenAdapter --
        ' Prepares to update a table.  This is either a table name or a full SEQUAL
        ' statement.
        Private Function OpenAdapterNth(ByRef cDatabase As Database, ByVal sSQL As String,
                                        ByRef sParameters() As String, ByRef vValues() As Object) As Long
            Dim dsDataSet As DataSet

            cDatabase.OpenConnection()

            ' Open the table, according to the passed SQL string
            ' This will allow flexibility so you can restrict the table significantly
            daAdapter = New OleDbDataAdapter(sSQL, cDatabase.Connection)
            For loopCounter As Integer = 0 To sParameters.Length - 1
                daAdapter.SelectCommand.Parameters.AddWithValue(sParameters(loopCounter), vValues(loopCounter))
            Next

            ' To capture Insert rows, updates, etc, and produce update statements, we can
            ' use the CommandBuilder
            cbCommandBuilder = New OleDbCommandBuilder(daAdapter)

            ' Now add this to our data set.
            dsDataSet = New DataSet
            daAdapter.Fill(dsDataSet, "DATA")

            ' Return the # of rows
            Return CLng(dsDataSet.Tables(0).Rows.Count())
        End Function

        '----------------------------------------------------------------------------------------------------------
        ' Supporting functions
        '----------------------------------------------------------------------------------------------------------

        '----------------------------------------------------------------------------------------------------------
        ' AnyCharExists --
        ' Used to find if a string contains one of a set of passed characters
        Private Function AnyCharExists(ByVal sExistingString As String) As Boolean
            Dim sChars() As String
            Dim loopCounter As Short

            sChars = New String() {"~~", "%"}

            For loopCounter = 0 To sChars.Length() - 1

                If InStr(sExistingString, sChars(loopCounter)) > 0 Then
                    Return True
                End If

            Next

            Return False
        End Function

        '----------------------------------------------------------------------------------------------------------
        ' AnyValueExists --
        Private Function AnyValueExists(ByRef sValues() As String) As Boolean
            ' Returns true if ANY of the strings are non-empty...  i.e. would be included.

            Dim loopCounter As Short

            For loopCounter = 0 To sValues.Length() - 1
                If Len(sValues(loopCounter)) > 0 Then
                    Return True
                End If
            Next

            Return False

        End Function

        '----------------------------------------------------------------------------------------------------------
        ' PUBLIC SUBROUTINES
        '----------------------------------------------------------------------------------------------------------
        ' Update --
        ' Essentially copies back all values from the modified table set
        Public Function Update() As Boolean
            Dim nCopyCount As Long

            Try

                If Me.Columns.Count > 0 Then
                    ' Copy any changes back to the database
                    If Me.GetChanges IsNot Nothing Then
                        nCopyCount = daAdapter.Update(Me)
                        Me.AcceptChanges()
                    End If
                End If

            Catch ex As System.Exception
                Trace.WriteLine("UpdateTable.Update;" & ex.Message)
                Return False
            End Try

            Return True


        End Function

        '----------------------------------------------------------------------------------------------------------
        ' Dispose --
        ' Dispose the table.
        Public Shadows Sub Dispose()

            bDispose = True
            cbCommandBuilder.Dispose()
            daAdapter.Dispose()
            MyBase.Dispose()

        End Sub

    End Class
End Namespace
