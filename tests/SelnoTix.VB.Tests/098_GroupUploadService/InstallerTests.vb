Imports System.ComponentModel
Imports System.Configuration.Install
Imports System.ServiceProcess

Namespace GroupUploadServiceTests
    Public Class InstallerTests
        ' The install tool (InstallUtil) finds the installers of the service's exe by their
        ' RunInstaller attribute; they install the service to run as LocalSystem and to start
        ' automatically, under its display name.
        <Fact>
        Public Sub InstallToolFindsTheServiceInstaller()
            Dim exe = GetType(GroupUploadService.GroupUploadService).Assembly
            Dim installers = exe.GetTypes().Where(Function(t) GetType(Installer).IsAssignableFrom(t) AndAlso
                                                      t.GetCustomAttributes(GetType(RunInstallerAttribute), False).Cast(Of RunInstallerAttribute)().Any(Function(a) a.RunInstaller)).ToList()
            Using installer = CType(Activator.CreateInstance(installers.Single()), Installer)
                Dim process = installer.Installers.OfType(Of ServiceProcessInstaller)().Single()
                Dim service = installer.Installers.OfType(Of ServiceInstaller)().Single()
                Assert.Equal(ServiceAccount.LocalSystem, process.Account)
                Assert.Equal(ServiceStartMode.Automatic, service.StartType)
                Assert.Equal("PPS8GroupUploadService", service.ServiceName)
                Assert.Equal("AS PPS8 Group Upload Service", service.DisplayName)
            End Using
        End Sub
    End Class
End Namespace
