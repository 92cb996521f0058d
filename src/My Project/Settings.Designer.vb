Option Strict On
Option Explicit On

Namespace My
    ''' <summary>
    ''' The library's settings. A host program overrides them in its configuration file, section
    ''' applicationSettings/RenvaVo.Components.My.MySettings.
    ''' </summary>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        ''' <summary>
        ''' The StagLogin service. The default is the service stand-in (stubs/StagLoginService) on this machine.
        ''' </summary>
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://localhost:8736/StagLogin.asmx")>  _
        Public ReadOnly Property RenvaVo_Components_StagService_StagLogin() As String
            Get
                Return CType(Me("RenvaVo_Components_StagService_StagLogin"), String)
            End Get
        End Property
    End Class
End Namespace
