'My.Settings of the library: the smart-views Keep Filters choice and the update containers' URLs.
Namespace My

    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("False")>
        Public Property LTKeepSmartViewsFilters() As Boolean
            Get
                Return CType(Me("LTKeepSmartViewsFilters"), Boolean)
            End Get
            Set
                Me("LTKeepSmartViewsFilters") = Value
            End Set
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("http://127.0.0.1:10000/devstoreaccount1/mainapp-updates")>
        Public ReadOnly Property AzureContainerMainAppUpdateUrl() As String
            Get
                Return CType(Me("AzureContainerMainAppUpdateUrl"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("http://127.0.0.1:10000/devstoreaccount1/trial-addons")>
        Public ReadOnly Property AzureContainerTrialAddOnsUpdateUrl() As String
            Get
                Return CType(Me("AzureContainerTrialAddOnsUpdateUrl"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("http://127.0.0.1:10000/devstoreaccount1/reveal-dashboards")>
        Public ReadOnly Property AzureContainerRevealStdDashboardsUpdateUrl() As String
            Get
                Return CType(Me("AzureContainerRevealStdDashboardsUpdateUrl"), String)
            End Get
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(),
         Global.System.Configuration.DefaultSettingValueAttribute("")>
        Public ReadOnly Property AzureContainerCustomAddOnsUpdateUrl() As String
            Get
                Return CType(Me("AzureContainerCustomAddOnsUpdateUrl"), String)
            End Get
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.JallaTroUIVb.My.MySettings
            Get
                Return Global.JallaTroUIVb.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
