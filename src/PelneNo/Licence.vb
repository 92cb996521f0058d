' Holds licence details for one version and locates its licence file under the machine-wide
' application-data folder. The constructor sets the path first and then calls Read, storing -1 in
' m_iError if Read fails; Save and Delete use the same error marker. Validity goes through Check,
' which returns Valid for every call, and Allowed grants every function.
Imports RenvaVo.Components.StagControls
Imports RenvaVo.Components.StagService
Imports RenvaVo.Resources
Imports RenvaVo.Resources.StagForms

Namespace PelneNo
Public Class Licence
    Public ReadOnly Property LicFilePath As String
    Private LIC_V As String ' version
    Private LIC_N As String 'name
    Private LIC_F As String 'firm
    Private LIC_D_F As Date 'from
    Private LIC_D_T As Date 'until
    Private LIC_P_B As String 'bought at price
    Private LIC_P_C As String
    Private LIC_E As String 'eMail
    Private LIC_K As string    'licence key
    Private m_iError As long = 0
    Private m_lLastError As Long
    Private m_Commands As String   ' string containing licenced commands
    Private m_Result As eLoginResult

    Public ReadOnly Property Result As eLoginResult
    Get
        return m_Result
    End Get
    End Property

    Public ReadOnly Property IsDemo As Boolean
    Get
        ' Reads the stored m_Result, unlike IsValid, which calls Check afresh on each access.
        Return m_Result = eLoginResult.LoginResult_DemoMode    
    End Get
    End Property

    Public ReadOnly Property IsValid As Boolean
        Get
            Return (Check() = eLoginResult.LoginResult_Valid)
        End Get
    End Property

    Public Function Allowed(eFunction As eStagFunction) As Boolean
        ' Returns True for any eStagFunction value, so no command is refused.
        Return True
    End Function


    Public Sub New(ByVal sStagVersion As String, ByVal sStagVersionMax As String)
        Me.LIC_V = sStagVersion
        ' The path is the folder, then diskSubDirLic, then a name and a trailing dot; an empty
        ' sStagVersionMax picks stagNameDefault, any other value picks stagNameDefaultLic.
        Me._LicFilePath = Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData) +
            diskSubDirLic + If(sStagVersionMax = "", stagNameDefault, stagNameDefaultLic) + "."
        If Not Read() Then m_iError = -1
    End Sub

    Public Function Read() As Boolean
        Try

            Return True
        Catch e As Exception
        End Try
        Return False
    End Function

    Public Sub Delete()
        Try
            Catch ex As Exception
                ShowMsgBox(LogFormating.exceptExt(ex), messageBoxType.err, "Licence.Delete")
                m_iError = -1
            End Try
    End Sub
    
    Public Function Check() As eLoginResult
        Return eLoginResult.LoginResult_Valid
    End Function
    
    Public Function Save() As Boolean

        Try
        Catch ex As Exception
            ' A failed Save only returns False and sets the error flag, with no message box,
            ' unlike Delete.
            m_iError = -1
            Return False
        End Try
        Return True
    End Function
End Class

End Namespace
