Option Strict On
Option Explicit On

Namespace My

    ''' <summary>
    ''' The project's settings: the last email given in the error dialog (per user) and the address
    ''' of the error report service (per application, overridable in the host's config file).
    ''' </summary>
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), _
         Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property LastEmail() As String
            Get
                Return CType(Me("LastEmail"), String)
            End Get
            Set(ByVal value As String)
                Me("LastEmail") = value
            End Set
        End Property

        <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl), _
         Global.System.Configuration.DefaultSettingValueAttribute("http://127.0.0.1:8080/ErrorReport.asmx")> _
        Public ReadOnly Property ErrorReporting_ErrorReportService_ErrorReport() As String
            Get
                Return CType(Me("ErrorReporting_ErrorReportService_ErrorReport"), String)
            End Get
        End Property
    End Class

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")> _
        Friend ReadOnly Property Settings() As Global.ErrorReporting.My.MySettings
            Get
                Return Global.ErrorReporting.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
