Imports System.Configuration
Imports System.ComponentModel
Imports System.Configuration.Install

''' <summary>
''' RunInstaller(True) lets InstallUtil find this class and register the service.
''' </summary>
<RunInstaller(True)> Public Class ProjectInstaller
    Inherits Installer

    Public Sub New()
        MyBase.New()

        'This call is required by the designer.
        InitializeComponent()

        'Add initialization code after the call to InitializeComponent
    End Sub

    'Installer overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.DeviceCommunicator_ServiceProcessInstaller = New System.ServiceProcess.ServiceProcessInstaller()
        Me.DeviceCommunicator_ServiceInstaller = New System.ServiceProcess.ServiceInstaller()
        '
        'DeviceCommunicator_ServiceProcessInstaller
        '
        Me.DeviceCommunicator_ServiceProcessInstaller.Account = System.ServiceProcess.ServiceAccount.LocalSystem
        Me.DeviceCommunicator_ServiceProcessInstaller.Password = Nothing
        Me.DeviceCommunicator_ServiceProcessInstaller.Username = Nothing
        '
        'DeviceCommunicator_ServiceInstaller
        '
        Me.DeviceCommunicator_ServiceInstaller.ServiceName = "ixsaNia Device Communicator"
        '
        'ProjectInstaller
        '
        Me.Installers.AddRange(New System.Configuration.Install.Installer() {Me.DeviceCommunicator_ServiceProcessInstaller, Me.DeviceCommunicator_ServiceInstaller})

    End Sub

    ''' <summary>
    ''' Runs as LocalSystem, so no user name or password is set.
    ''' </summary>
    Friend WithEvents DeviceCommunicator_ServiceProcessInstaller As System.ServiceProcess.ServiceProcessInstaller
    ''' <summary>
    ''' Windows registers the service under the ServiceName set above.
    ''' </summary>
    Friend WithEvents DeviceCommunicator_ServiceInstaller As System.ServiceProcess.ServiceInstaller

End Class
