Imports System.IO
Imports System.ServiceProcess
Imports DeviceCommunicator_Service.IdcFunc

<Assembly: Runtime.CompilerServices.InternalsVisibleTo("VbTests")>

''' <summary>
''' The service ProjectInstaller registers. OnStart fills Proj from My.Settings, loads the profile and
''' polls its import folder; a file whose import fails with an error is moved to import_error.
''' </summary>
Public Class DeviceCommunicatorService
    Inherits ServiceBase

    ''' <summary>
    ''' System.Timers.Timer raises Elapsed on a thread-pool thread, not the service thread.
    ''' WithEvents lets the Handles clause on pollTimer_Elapsed bind to it.
    ''' </summary>
    Private WithEvents pollTimer As New Timers.Timer

    Public Shared Sub Main()
        ' Run blocks for the life of the process and passes the service control manager's start
        ' and stop requests to OnStart and OnStop.
        ServiceBase.Run(New DeviceCommunicatorService)
    End Sub

    Public Sub New()
        ' OnStart copies this name into Proj.App.
        ServiceName = "ixsaNia Device Communicator"
    End Sub

    Protected Overrides Sub OnStart(ByVal args() As String)
        Logging.IWRLogManager.pProgrammname = "DeviceCommunicatorService"
        Proj.App = ServiceName
        Proj.Debug = My.Settings.Debug
        ' PathProg is the folder of the executable, so relative PathApp and PathProfile settings
        ' resolve against it. Path.Combine returns an absolute setting as it stands.
        Proj.PathProg = AppDomain.CurrentDomain.BaseDirectory
        Proj.PathApp = Path.Combine(Proj.PathProg, My.Settings.PathApp)
        Proj.PathProfile = Path.Combine(Proj.PathProg, My.Settings.PathProfile)
        Proj.Profile = My.Settings.Profile
        Proj.PathMyDoc = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        Proj.envMachineName = Environment.MachineName
        Proj.envUserName = Environment.UserName
        Proj.envUserDomainName = Environment.UserDomainName
        ' profile.ImportPath is read only after this call, both here and in every later poll.
        ProfileFunc.load_Profile(Proj.Profile)
        ' CreateDirectory also creates missing parent folders and does nothing when they exist.
        ' This makes sure the import folder and its status subfolder are both present.
        Directory.CreateDirectory(profile.ImportPath & "\status\")
        ' Interval is in milliseconds, so the default PollSeconds of 5 gives 5000.
        pollTimer.Interval = My.Settings.PollSeconds * 1000
        pollTimer.Start()
    End Sub

    Protected Overrides Sub OnStop()
        pollTimer.Stop()
    End Sub

    Private Sub pollTimer_Elapsed(ByVal sender As Object, ByVal e As Timers.ElapsedEventArgs) Handles pollTimer.Elapsed
        ' Stopping the timer for the whole pass keeps a slow import from overlapping the next
        ' tick. Finally restarts it even when PollImport throws, so one failure does not end
        ' polling.
        pollTimer.Stop()
        Try
            PollImport()
        Finally
            pollTimer.Start()
        End Try
    End Sub

    ''' <summary>Imports every file of the profile's import folder that matches its file pattern.</summary>
    Friend Shared Sub PollImport()
        ' The folder is checked again after every import, and the loop ends only when
        ' CheckImportFile returns an empty string.
        Dim _file As String = ImportFunc.CheckImportFile(profile.ImportPath, profile.ImportFile)
        Do While _file <> ""
            ' The shared flag is cleared before each file, so a True read after DoImport belongs
            ' to this file and not an earlier one.
            hasFileError = False
            ImportFunc.DoImport(_file)
            ' Only a file flagged with an error is moved, into the import_error subfolder of the
            ' import path.
            If hasFileError Then HelpFunc.MoveFile(_file, profile.ImportPath & "\import_error\")
            _file = ImportFunc.CheckImportFile(profile.ImportPath, profile.ImportFile)
        Loop
    End Sub
End Class
