' Opens and holds an OLE DB connection to an Access database file through the ACE provider, and
' records the text of a connection failure instead of throwing it. It also turns a raw text
' directory listing into FileStruct records. Database keeps one connection in mcnConnection, which
' Connect creates and OpenConnection, CloseConnection, Close and Dispose then use, so Connect must
' run before the others. DirectoryListParser parses the whole listing once in its constructor: it
' classes each line-feed-separated record as Unix or Windows style, parses it, and keeps it unless
' parsing fails or the name is "." or "..". Its properties return copies of that list, either
' whole or split by whether an entry has an extension.
Imports System.Text.RegularExpressions
Imports RenvaVo.Resources
Namespace CommonUtils
Public Class Database
    Implements IDisposable

#Region "Declarations"
    ''' <summary>
    ''' Nothing until Connect gets as far as building the connection; Protected so subclasses can
    ''' use it directly.
    ''' </summary>
    Protected mcnConnection As OleDb.OleDbConnection
    ''' <summary>
    ''' Path passed to the last Connect call, kept even when that connection fails.
    ''' </summary>
    Private msDatabase As String
    Private msPassword As String
    ''' <summary>
    ''' Message of the last exception caught by Connect; a later successful Connect does not clear
    ''' it.
    ''' </summary>
    Private msError As String
#End Region
    ''' <summary>
    ''' The Boolean result of Connect is dropped here, so a failed open does not throw; callers must
    ''' check LastErrorMessage or Connection.
    ''' </summary>
    Sub New(ByVal sMdb As String)
        'open a connection to the specified database
        Connect(sMdb, "")

    End Sub
    Sub New(ByVal sMdb As String, ByVal bPassword As Boolean)
    End Sub
    ''' <summary>
    ''' Opens the OLE DB connection to the Access file, with the password when one is given. A
    ''' failure returns False and leaves its text in LastErrorMessage.
    ''' </summary>
    Public Function Connect(ByVal sMdb As String, ByVal sPassword As String) As Boolean
        msDatabase = sMdb
        msPassword = sPassword
        Try
            ' The builder quotes values as needed, so a path with spaces or semicolons still forms
            ' a valid connection string.
            Dim oBuilder As New OleDb.OleDbConnectionStringBuilder With {.Provider = "Microsoft.ACE.OLEDB.12.0", .DataSource = sMdb}
            ' The password key is added only when a password is supplied.
            If sPassword <> "" Then oBuilder("Jet OLEDB:Database Password") = sPassword
            mcnConnection = New OleDb.OleDbConnection(oBuilder.ConnectionString)
            ' If Open throws, mcnConnection is already assigned but closed, so OpenConnection can
            ' retry it later.
            mcnConnection.Open()
            Return True
        Catch ex As Exception
            ' Only the message is kept; the exception type and stack trace are discarded.
            msError = ex.Message
            Return False
        End Try
    End Function
    Public Sub OpenConnection()
        ' Only a Closed connection is reopened, so an open connection is left as it is;
        ' mcnConnection must have been created by Connect, as it is Nothing otherwise.
        If mcnConnection.State = ConnectionState.Closed Then mcnConnection.Open()
    End Sub
    Public Sub CloseConnection()
        ' Unlike Close, this does not check for Nothing, so it throws if Connect never created a
        ' connection.
        mcnConnection.Close()
    End Sub
    Public ReadOnly Property LastErrorMessage As String
        Get
            Return msError
        End Get
    End Property
    ''' <summary>
    ''' Disposal goes through Close, which tolerates a connection that was never created.
    ''' </summary>
    Public Sub Dispose() Implements System.IDisposable.Dispose
        Close()
        GC.SuppressFinalize(Me)
    End Sub
    Public Sub ReOpen()
        Close()
    End Sub

    Public Sub Close()
        ' The null-conditional call makes this a no-op when Connect failed before creating the
        ' connection; closing an already closed connection is also harmless.
        mcnConnection?.Close()
    End Sub
    Public ReadOnly Property Active As Boolean
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Returns the live connection, which may be Nothing, or closed if Open failed.
    ''' </summary>
    Public ReadOnly Property Connection As OleDb.OleDbConnection
        Get
            Return mcnConnection
        End Get
    End Property

    ''' <summary>
    ''' Returns the same text as LastErrorMessage.
    ''' </summary>
    Public ReadOnly Property ErrorMessage As String
        Get
            Return LastErrorMessage
        End Get
    End Property


    Public Function TableValue(ByVal sSQL As String, ByVal sField As String, ByVal nError As Long) As Long
        'this function returns the value of sField in snapshot of the 
        'passed SQL statement
        'if an error occurs or if the record, sField or sTable do not exist 
        '                                                 the function returns nError
        Return 0
    End Function
    Public Function TableValue(ByVal sSQL As String, ByVal sField As String, ByVal sError As String) As String
        'this function returns the value of sField in snapshot of the 
        'passed SQL statement
        'if an error occurs or if the record, sField or sTable do not exist 
        '                                                 the function returns sError
    End Function
    Public Function TableValue(ByVal sSQL As String, _
                               ByRef sParameters() As String, ByRef vValues() As Object, _
                               ByVal sField As String, ByVal nError As Long) As Long

    End Function
    Public Function TableValue(ByVal sSQL As String, _
                               ByRef sParameters() As String, ByRef vValues() As Object, _
                               ByVal sField As String, ByVal sError As String) As String

    End Function


    Public Function GetRecord(ByRef dtTable As System.Data.DataTable, ByVal sSQL As String, ByRef drResult() As System.Data.DataRow) As Boolean

        Return True
    End Function

    Public Function Execute(ByVal sSQL As String) As Long
        Return 0
    End Function
    Public Function Execute(ByVal sSQL As String, _
                            ByRef sParameters() As String, ByRef vValues() As Object) _
                                                                        As Long

    End Function


    Public Function GetUpdateableTable(ByVal sSQL As String, ByVal sKey As String) _
                                        As UpdateTable

        Return Nothing
    End Function
    Public Function GetUpdateableTable(ByVal sSQL As String, ByRef sKeys() As String) _
                                        As UpdateTable

        Return Nothing
    End Function
    Public Function GetUpdateableTable(ByVal sSQL As String, ByVal sKey As String, _
                                       ByRef sParameters() As String, _
                                       ByRef vValues() As Object) _
                                        As UpdateTable

        Return Nothing
    End Function
    Public Function GetUpdateableTable(ByVal sSQL As String, ByRef sKeys() As String, _
                                       ByRef sParameters() As String, _
                                       ByRef vValues() As Object) _
                                        As UpdateTable
        Return Nothing
    End Function


    Public Function GetTable(ByVal sSQL As String) As System.Data.DataTable

        Return Nothing
    End Function
    Public Function GetTable(ByVal sTableName As String, ByVal sSQL As String) As System.Data.DataTable

        Return Nothing
    End Function
    Public Function GetTable(ByRef dtResult As System.Data.DataTable, _
                             ByVal sTableName As String, ByVal sSQL As String) As System.Data.DataTable

        Return Nothing
    End Function

    Public Function GetTable(ByVal sSQL As String, _
                             ByRef sParameters() As String, ByRef vValues() As Object _
                             ) As System.Data.DataTable

        Return Nothing
    End Function
    Public Function GetTable(ByRef dtResult As System.Data.DataTable, _
                             ByVal sTableName As String, ByVal sSQL As String, _
                            ByRef sParameters() As String, ByRef vValues() As Object _
                             ) As System.Data.DataTable

        Return Nothing
    End Function

    Public Function SetPrimaryKey(ByRef dtTable As System.Data.DataTable, ByVal sKey As String) As Boolean
        Return True
    End Function
    Public Function SetPrimaryKey(ByRef dtTable As System.Data.DataTable, ByRef sKeys() As String) As Boolean

        Return True
    End Function

    Public Function UpdateTable(ByRef dtUpdates As System.Data.DataTable, ByVal sSQL As String) As Boolean
        Return True
    End Function

End Class

End Namespace


Namespace CommonUtils.WebUtils
 Public Class DirectoryListParser
    ''' <summary>
    ''' Filled once by the constructor; the properties below never change it.
    ''' </summary>
    Private _directoryListing As List(Of FileStruct)

    Sub New(ByVal responseString As String)
        _directoryListing = GetList(responseString)
    End Sub

    Public ReadOnly Property FullListing() As FileStruct()
        Get
            ' ToArray builds a new array on each call, so reordering or replacing elements in it
            ' leaves the parsed list unchanged.
            Return _directoryListing.ToArray()
        End Get
    End Property

    Public ReadOnly Property FileList() As FileStruct()
        Get
            ' Any entry with an extension counts as a file, so a directory named "v1.2" lands
            ' here, while a file such as "Makefile" goes to DirectoryList.
            Dim q = From file In _directoryListing _
                    Where file.Extension <> "" _
                    Select file

            Return q.ToArray()
        End Get
    End Property

  Public ReadOnly Property DirectoryList() As FileStruct()
        Get
            ' Complement of FileList: entries with an empty extension, whether they are
            ' directories or extensionless files.
            Dim q = From file In _directoryListing _
                    Where file.Extension = "" _
                    Select file

            Return q.ToArray()
        End Get
    End Property

    Private Function GetList(ByVal datastring As String) As List(Of FileStruct)
        ' Splitting on line feed alone leaves a trailing carriage return on CRLF lines, which
        ' ParseFileStructFromListRecord strips; a final line feed yields an empty last record.
        Dim dataRecords As String() = datastring.Split(CChar(Microsoft.VisualBasic.vbLf))
        Dim _list As New List(Of FileStruct)()

        For Each data As String In dataRecords
            ' A record that throws is skipped silently instead of failing the whole listing. This
            ' covers a blank line, a summary line in no known style and a size that is not a
            ' number.
            Try
                Dim _record As FileStruct = ParseFileStructFromListRecord(data)
                ' Drops the current and parent directory entries so only real children remain.
                If _record.Name <> "." And _record.Name <> ".." Then
                    _list.Add(_record)
                End If
            Catch
            End Try
        Next

        Return _list
    End Function


    ''' <summary>
    ''' Reads one record in the style it shows, e.g. "12-13-26  09:15AM       <DIR>          docs"
    ''' or "12-13-26  09:15AM                 1234 readme.txt" in Windows style. A record in no
    ''' known style throws.
    ''' </summary>
    Private Function ParseFileStructFromListRecord(ByVal data As String) As FileStruct
        Dim record As String = data.TrimEnd(ControlChars.Cr)
        Dim _record As New FileStruct()
        ' The style is guessed per record, so a listing that mixes styles is still parsed line by
        ' line.
        Select Case GuessFileListStyle(New String() {record})
            Case FileListStyle.UnixStyle
                _record = TryParseFileStructFromUnixStyleListRecord(record)
            Case FileListStyle.WindowsStyle
                ' GrabNextEntry consumes from the front of record. For "12-13-26  09:15AM
                ' <DIR>          docs" it takes "12-13-26" and "09:15AM", joins them with one
                ' space and leaves "<DIR>          docs".
                _record.CreateTime = GrabNextEntry(record, " "c, 0) & " " & GrabNextEntry(record, " "c, 0)
                ' The third entry is either the "<DIR>" marker or the byte count; Long.Parse
                ' throws on anything else, and GetList skips such a record.
                Dim sSize As String = GrabNextEntry(record, " "c, 0)
                _record.IsDirectory = (sSize = "<DIR>")
                If Not _record.IsDirectory Then _record.Size = Long.Parse(sSize)
                ' Whatever remains after the size is the name, so a name that contains spaces
                ' stays whole.
                _record.Name = record
                _record.Extension = IO.Path.GetExtension(record)
        End Select
        ' Catches the Unknown style and any Unix record the stricter parser could not match, since
        ' both leave Name empty.
        If String.IsNullOrEmpty(_record.Name) Then Throw New FormatException("Not a directory listing record: " & data)
        Return _record
    End Function

    ''' <summary>
    ''' The style of the first record that shows one: Unix ("drwxr-xr-x ...") or Windows
    ''' ("12-13-26  09:15AM ..."); Unknown when none does.
    ''' </summary>
    Public Function GuessFileListStyle(ByVal recordList As String()) As FileListStyle
        For Each record As String In recordList
            ' Unix test: a type character of "-", "l" or "d", then nine permission characters,
            ' then whitespace; it is tried before the Windows test for each record.
            If Regex.IsMatch(record, "^[\-ld][\-rwxtsST]{9}\s") Then Return FileListStyle.UnixStyle
            ' Windows test: a date with a two- to four-digit year, followed by an hh:mm time.
            If Regex.IsMatch(record, "^\d{2}-\d{2}-\d{2,4}\s+\d{2}:\d{2}") Then Return FileListStyle.WindowsStyle
        Next
        Return FileListStyle.Unknown
    End Function

    Private Function TryParseFileStructFromUnixStyleListRecord(ByVal record As String) As FileStruct
        ' For "drwxr-xr-x 2 owner group 4096 Jan 5 10:30 docs" this gives dir "d", size 4096,
        ' timestamp "Jan 5 10:30" and name "docs". The last part of the timestamp is either hh:mm
        ' or a four-digit year, and name takes the rest of the line.
        Dim _usRx As New Regex("^(?<dir>[\-ld])(?:[\-rwxt]{9})\s+\d+\s+\w+\s+\w+\s+(?<size>\d+)\s+(?<timestamp>\w+\s+\d+\s+(?:\d+:\d+|\d{4}))\s(?<name>.+)$")
        Dim mt As Match = _usRx.Match(record)
        Dim _record As New FileStruct()

        ' On no match the empty FileStruct is returned, and the caller's empty-Name check turns it
        ' into an exception.
        If mt.Success Then
            _record.IsDirectory = (mt.Groups("dir").Value = "d")
            _record.Size = Long.Parse(mt.Groups("size").Value)
            _record.CreateTime = mt.Groups("timestamp").Value
            _record.Name = mt.Groups("name").Value
            _record.Extension = IO.Path.GetExtension(_record.Name)
        End If
        Return _record
    End Function

    ''' <summary>
    ''' Returns the text from startIndex up to the next separator and leaves record at the entry
    ''' after it, e.g. "12-13-26  09:15AM  docs" gives "12-13-26" and leaves "09:15AM  docs".
    ''' </summary>
    Private Function GrabNextEntry(ByRef record As String, ByVal separator As Char, ByVal startIndex As Integer) As String
        ' record is ByRef and shortened on each call, so repeated calls with startIndex 0 walk
        ' through the entries in order.
        Dim nEnd As Integer = record.IndexOf(separator, startIndex)
        ' With no separator left, the whole remainder is the entry and record becomes empty.
        If nEnd < 0 Then nEnd = record.Length
        Dim sEntry As String = record.Substring(startIndex, nEnd - startIndex)
        ' TrimStart removes the whole run of separators, so multi-space column padding counts as
        ' one break.
        record = record.Substring(nEnd).TrimStart(separator)
        Return sEntry
    End Function

End Class
End Namespace
