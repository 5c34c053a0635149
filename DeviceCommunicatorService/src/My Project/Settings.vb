Namespace My
    ''' <summary>The service's settings (applicationSettings in the .exe.config).</summary>
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        ''' <summary>
        ''' All callers share this one instance. Synchronized wraps it so that access from several
        ''' threads, such as the timer's pool thread, is locked.
        ''' </summary>
        Public Shared ReadOnly Property [Default] As MySettings = CType(Synchronized(New MySettings()), MySettings)

        ''' <summary>Name of the profile INI (without .ini) in PathProfile.</summary>
        <Global.System.Configuration.ApplicationScopedSetting(), Global.System.Configuration.DefaultSettingValue("Scans")>
        Public ReadOnly Property Profile() As String
            Get
                ' The indexer reads the value from applicationSettings in the config and falls
                ' back to the DefaultSettingValue "Scans" when the entry is absent.
                Return CType(Me("Profile"), String)
            End Get
        End Property

        ''' <summary>Folder of the profile INIs; relative paths start at the program folder.</summary>
        <Global.System.Configuration.ApplicationScopedSetting(), Global.System.Configuration.DefaultSettingValue("profile\")>
        Public ReadOnly Property PathProfile() As String
            Get
                ' OnStart combines this with the program folder, so the default gives
                ' C:\Prog\profile\ for a program in C:\Prog.
                Return CType(Me("PathProfile"), String)
            End Get
        End Property

        ''' <summary>Data folder (reports\ for the print layouts, global.ini); relative to the program folder.</summary>
        <Global.System.Configuration.ApplicationScopedSetting(), Global.System.Configuration.DefaultSettingValue("")>
        Public ReadOnly Property PathApp() As String
            Get
                ' With the empty default, Path.Combine in OnStart makes PathApp the program folder
                ' itself.
                Return CType(Me("PathApp"), String)
            End Get
        End Property

        ''' <summary>
        ''' This is the number of seconds from the end of one import pass to the next tick, because
        ''' the timer restarts only after the pass. OnStart multiplies it by 1000.
        ''' </summary>
        <Global.System.Configuration.ApplicationScopedSetting(), Global.System.Configuration.DefaultSettingValue("5")>
        Public ReadOnly Property PollSeconds() As Integer
            Get
                Return CType(Me("PollSeconds"), Integer)
            End Get
        End Property

        ''' <summary>
        ''' OnStart copies this value into Proj.Debug.
        ''' </summary>
        <Global.System.Configuration.ApplicationScopedSetting(), Global.System.Configuration.DefaultSettingValue("False")>
        Public ReadOnly Property Debug() As Boolean
            Get
                Return CType(Me("Debug"), Boolean)
            End Get
        End Property

        ''' <summary>0 sends FTP without the system's proxy.</summary>
        <Global.System.Configuration.ApplicationScopedSetting(), Global.System.Configuration.DefaultSettingValue("0")>
        Public ReadOnly Property ProxyMode() As Integer
            Get
                Return CType(Me("ProxyMode"), Integer)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' HideModuleName lets callers write My.Settings instead of naming the module.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module MySettingsProperty
        Friend ReadOnly Property Settings() As MySettings
            Get
                ' Every My.Settings access returns the same shared Default instance.
                Return MySettings.Default
            End Get
        End Property
    End Module
End Namespace
