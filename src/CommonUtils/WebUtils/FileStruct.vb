Namespace CommonUtils.WebUtils

    ''' <summary>The layouts of an FTP directory listing that DirectoryListParser reads.</summary>
    Public Enum FileListStyle
        UnixStyle
        WindowsStyle
        Unknown
    End Enum

    ''' <summary>One entry of an FTP directory listing.</summary>
    Public Structure FileStruct
        Public IsDirectory As Boolean
        Public Name As String
        Public Extension As String
        Public Size As Long
        Public CreateTime As String
    End Structure

End Namespace
