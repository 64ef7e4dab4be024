Option Strict On
Option Explicit On

Namespace My

    ''' <summary>
    ''' The program's settings (Settings.settings). The aerial-photo service's address is read from
    ''' the program's .config, so a run can point it at another server.
    ''' </summary>
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Partial Public NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl), _
         Global.System.Configuration.DefaultSettingValueAttribute("http://127.0.0.1:8088/TerraService2.asmx")> _
        Public ReadOnly Property _3DTopography_com_terraserver_usa_TerraService() As String
            Get
                Return CType(Me("_3DTopography_com_terraserver_usa_TerraService"), String)
            End Get
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global._3DTopography.My.MySettings
            Get
                Return Global._3DTopography.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
