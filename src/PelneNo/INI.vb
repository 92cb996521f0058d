' Reads and writes named settings, grouped by application, held in a DataSet loaded from an XML
' file. The file is read lazily: the first GetValue, SetValue or GetPath goes through ReadIni to
' Load, and the flag is set only after a successful read, so a missing file is checked again on
' the next call. Lookups filter the Settings table by Application and Setting, and SetValue writes
' the whole DataSet back to disk with its schema after each change.
Imports System.Data
Imports System.Xml
Imports System.IO

Namespace PelneNo

Public Class INI

    Private m_bHasRead As Boolean = False
    Private m_dsData As DataSet
    Private m_sFullPath As String

#Region "Constructor"

    Sub New()
        ' Constructor
    End Sub

    ''' <summary>
    ''' Reads the given file instead of RenvaVo.XML in GetRenvaVo_INI_Directory.
    ''' </summary>
    Sub New(ByVal sFullPath As String)
        m_sFullPath = sFullPath
    End Sub

#End Region


#Region "Public Methods"


    Public Function Load() As Boolean
        Dim strFile As String


        strFile = "RenvaVo.XML"

        ' Only the parameterless constructor leaves the path Nothing, so the default file is used
        ' only then, and the path is kept for later saves.
        If m_sFullPath Is Nothing Then m_sFullPath = System.IO.Path.Combine(RenvaVoConnection.GetRenvaVo_INI_Directory(), strFile)

        'Read the INI file
        If System.IO.File.Exists(m_sFullPath) Then

            m_dsData = New DataSet
            m_dsData.ReadXml(m_sFullPath)

        Else
            ' A missing file returns False without raising an error, and callers fall back to an
            ' empty or given default.
            Return False
        End If

        Return True

    End Function

    Public Function Save() As Boolean


        ' Needs a DataSet already loaded by Load, because m_dsData stays Nothing until then.
        ' Writing the schema lets a later ReadXml rebuild the table with its column types.
        m_dsData.WriteXml(m_sFullPath, XmlWriteMode.WriteSchema)

        Return True

    End Function

    Public Function GetValue(ByVal sApp As String, ByVal sSetting As String) As String
        Dim sRet As String
        Dim Rows() As DataRow

        If m_bHasRead = False Then
            If ReadIni() = False Then
                Return ""
            End If
        End If

        ' Single quotes are doubled for the filter expression, so an application named a'b is
        ' matched as 'a''b'. If several rows match, only the first one's Value is used.
        Rows = m_dsData.Tables("Settings").Select("Application='" & Replace(sApp, "'", "''") & "' AND Setting='" & Replace(sSetting, "'", "''") & "'")

        If Rows.Length < 1 Then
            sRet = ""
        Else
            sRet = Rows(0)("Value").ToString
        End If

        Return sRet
    End Function

    Public Function GetValue(ByVal sApp As String, ByVal sSetting As String, ByVal sError As String) As String
        Dim sRet As String
        Dim Rows() As DataRow

        If m_bHasRead = False Then
            If ReadIni() = False Then
                ' sError is returned both when the file cannot be read and when no row matches.
                Return sError
            End If
        End If

        Rows = m_dsData.Tables("Settings").Select("Application='" & Replace(sApp, "'", "''") & "' AND Setting='" & Replace(sSetting, "'", "''") & "'")

        If Rows.Length < 1 Then
            sRet = sError
        Else
            sRet = Rows(0)("Value").ToString
        End If

        Return sRet
    End Function

    '---------------------------
    Public Function SetValue(ByVal sApp As String, ByVal sSetting As String, ByVal sValue As String) As Boolean
        Dim Rows() As DataRow
        Dim bSaveSuccess As Boolean

        If m_bHasRead = False Then
            If ReadIni() = False Then
                Return False
            End If
        End If

        Rows = m_dsData.Tables("Settings").Select("Application='" & Replace(sApp, "'", "''") & "' AND Setting='" & Replace(sSetting, "'", "''") & "'")

        If Rows.Length > 0 Then
            Rows(0)("Value") = sValue
        Else
            ' Values are added by position, so this depends on the Settings table listing its
            ' columns in the order Application, Setting, Value.
            m_dsData.Tables("Settings").Rows.Add(sApp, sSetting, sValue)
        End If

        ' Write to disk too
        bSaveSuccess = Save()


        Return bSaveSuccess

    End Function

    ''' <summary>
    ''' Performs the same lookup as the two-argument GetValue and returns the stored text unchanged.
    ''' </summary>
    Public Function GetPath(ByVal sApp As String, ByVal sSetting As String) As String
        Dim sRet As String
        Dim Rows() As DataRow

        If m_bHasRead = False Then
            If ReadIni() = False Then
                Return ""
            End If
        End If

        Rows = m_dsData.Tables("Settings").Select("Application='" & Replace(sApp, "'", "''") & "' AND Setting='" & Replace(sSetting, "'", "''") & "'")

        If Rows.Length < 1 Then
            sRet = ""
        Else
            sRet = Rows(0)("Value").ToString
        End If

        Return sRet
    End Function

#End Region

#Region "Special Properties"

    '---------------------------
    Public Property SupportFiles As String
        Get
            Return GetValue("General", "SupportFiles")
        End Get
        Set(ByVal Value As String)
            ' The Boolean result of SetValue is ignored, so a failed read or save is not reported
            ' by the setter.
            SetValue("General", "SupportFiles", Value)
        End Set
    End Property

    Public Property ColorBookPath As String
        Get
            Return GetValue("General", "ColorBookPath")
        End Get
        Set(ByVal Value As String)
            SetValue("General", "ColorBookPath", Value)
        End Set
    End Property

#End Region

#Region "Helper Methods"

    Private Function ReadIni() As Boolean

        'Read the INI file
        If m_bHasRead = False Then
            ' The flag stays False when Load fails, so each later call tries to read the file
            ' again.
            If Load() = False Then
                Return False
            End If
            m_bHasRead = True
        End If

        'Return true if the INI was loaded
        Return True

    End Function

#End Region

End Class

End Namespace
