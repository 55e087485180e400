<System.ComponentModel.RunInstaller(True)> Public Class ProjectInstaller
    Inherits System.Configuration.Install.Installer

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    'Installer overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents SMSServiceProcessInstaller As System.ServiceProcess.ServiceProcessInstaller
    Friend WithEvents SMSServiceInstaller As System.ServiceProcess.ServiceInstaller

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.SMSServiceProcessInstaller = New System.ServiceProcess.ServiceProcessInstaller
        Me.SMSServiceInstaller = New System.ServiceProcess.ServiceInstaller
        '
        'SMSServiceProcessInstaller
        '
        Me.SMSServiceProcessInstaller.Account = System.ServiceProcess.ServiceAccount.LocalSystem
        Me.SMSServiceProcessInstaller.Password = Nothing
        Me.SMSServiceProcessInstaller.Username = Nothing
        '
        'SMSServiceInstaller
        '
        Me.SMSServiceInstaller.DisplayName = "Fluid SMS Gateway 2.0"
        Me.SMSServiceInstaller.ServiceName = "Fluid SMS Gateway 2.0"
        Me.SMSServiceInstaller.StartType = System.ServiceProcess.ServiceStartMode.Automatic
        Me.Installers.AddRange(New System.Configuration.Install.Installer() {Me.SMSServiceProcessInstaller, Me.SMSServiceInstaller})

    End Sub

    Private Sub ServiceInstaller1_AfterInstall(ByVal sender As System.Object, ByVal e As System.Configuration.Install.InstallEventArgs) Handles SMSServiceInstaller.AfterInstall
    End Sub

    Private Sub ServiceProcessInstaller1_AfterInstall(ByVal sender As System.Object, ByVal e As System.Configuration.Install.InstallEventArgs) Handles SMSServiceProcessInstaller.AfterInstall
    End Sub

End Class
