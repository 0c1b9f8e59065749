Namespace My
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings), MySettings)

        Public Shared ReadOnly Property [Default] As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("https://siagf.paperless.cl")>
        Public ReadOnly Property RutaSiagf() As String
            Get
                Return CType(Me("RutaSiagf"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("https://siagfqa.paperless.cl")>
        Public ReadOnly Property RutaSiagfQA() As String
            Get
                Return CType(Me("RutaSiagfQA"), String)
            End Get
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings() As Global.ConsultaS.My.MySettings
            Get
                Return Global.ConsultaS.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
