Imports SelnoTix.VB.Tests.SuitePrograms

Namespace SuitePrograms
    ' A PPS installation for a program run of its own: the shared data folder with one account
    ' (EKCH, "London Air" at Copenhagen) and its user pilot1 (the stand-in's user of group Ops) in
    ' HKLM and HKCU of registry stores that only this run reads, and HOME, TMPDIR and
    ' XDG_DATA_HOME inside the run's folder.
    Public Class PpsInstallation
        Public ReadOnly Share As String
        Public ReadOnly Home As String

        Public Sub New(ByVal run As ProgramRun, ByVal password As String)
            Share = Path.Combine(run.Folder, "share")
            Home = Path.Combine(run.Folder, "home")
            Directory.CreateDirectory(Path.Combine(Share, "EKCH", "Assets"))
            Directory.CreateDirectory(Path.Combine(run.Folder, "tmp"))
            Directory.CreateDirectory(TrayLogDir)
            Dim machine = Path.Combine(run.Folder, "registry", "LocalMachine")
            ProgramRun.WriteRegistryKey(machine, "SOFTWARE\SELNOTIX", "CurrentVersion", "8.0")
            ProgramRun.WriteRegistryKey(machine, "SOFTWARE\SELNOTIX\8.0\InstallRoot", "SharedDataPath", Share)
            ProgramRun.WriteRegistryKey(machine, "SOFTWARE\SELNOTIX\8.0\Common\NAV2\1", "Name", "2401", "ConnectionString", "Data Source=.", "ValidFrom", "2024-01-25", "ValidTo", "2024-02-21")
            ProgramRun.WriteRegistryKey(machine, "SOFTWARE\SELNOTIX\8.0\Common\Border\1", "Name", "World", "ConnectionString", "Data Source=.", "ValidFrom", "2020-01-01")
            ProgramRun.WriteRegistryKey(machine, "SOFTWARE\SELNOTIX\8.0\Common\BorderIntersection\1", "Name", "World", "Directory", "GIS", "ConnectionString", "Data Source=.")
            ProgramRun.WriteRegistryKey(machine, "SOFTWARE\SELNOTIX\Accounts\1", "Name", "London Air", "ICAO_ID", "EKCH")
            Dim user = Path.Combine(Home, ".mono", "registry", "CurrentUser")
            ProgramRun.WriteRegistryKey(user, "SOFTWARE\SELNOTIX\Users", "CurrentUser", "1")
            ProgramRun.WriteRegistryKey(user, "SOFTWARE\SELNOTIX\Users\1", "UserName", "pilot1", "CurrentAccount", "1",
                                        "Password", "#" & Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(password)))
            run.Environment("MONO_REGISTRY_PATH") = Path.Combine(run.Folder, "registry")
            run.Environment("HOME") = Home
            run.Environment("XDG_DATA_HOME") = Path.Combine(Home, ".local", "share")
            run.Environment("XDG_CONFIG_HOME") = Path.Combine(Home, ".config")
            run.Environment("TMPDIR") = Path.Combine(run.Folder, "tmp")
        End Sub

        Public ReadOnly Property Assets As String
            Get
                Return Path.Combine(Share, "EKCH", "Assets")
            End Get
        End Property

        ' The tray programs' log folder of the account (PPSTrayLogDir).
        Public ReadOnly Property TrayLogDir As String
            Get
                Return Path.Combine(Home, ".local", "share", "SelnoTix", "PPS8", "EKCH", "Legacy", "Log")
            End Get
        End Property
    End Class
End Namespace
