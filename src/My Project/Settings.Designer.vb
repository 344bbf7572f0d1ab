Namespace My
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Public Shared ReadOnly Property [Default] As MySettings = CType(Synchronized(New MySettings()), MySettings)

        <Global.System.Configuration.ApplicationScopedSetting(), Global.System.Configuration.DefaultSettingValue("C:\FiveMServerCreator\")>
        Public ReadOnly Property ServerPath() As String
            Get
                Return CType(Me("ServerPath"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSetting(), Global.System.Configuration.DefaultSettingValue("https://drive.google.com/uc?authuser=0&id=YOUR_FILE_ID&export=download")>
        Public ReadOnly Property ResourcesUrl() As String
            Get
                Return CType(Me("ResourcesUrl"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSetting(), Global.System.Configuration.DefaultSettingValue("https://runtime.fivem.net/artifacts/fivem/build_server_windows/master/858-5a372a73ecf3318576f4196825d18e184227dd55/server.zip")>
        Public ReadOnly Property ServerUrl() As String
            Get
                Return CType(Me("ServerUrl"), String)
            End Get
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings() As Global.LandaTix.My.MySettings
            Get
                Return Global.LandaTix.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
