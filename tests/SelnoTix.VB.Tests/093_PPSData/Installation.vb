Imports ASConfiguration
Imports Microsoft.Win32
Imports SelnoTix.Domain.ManagerFactory

Namespace FastroutingSharedData
    ' An installation as the installer leaves it in HKLM/HKCU SOFTWARE\SELNOTIX (a NAV2 data set valid now,
    ' the border data set, an account and its user, shared data in the given folder), and the application
    ' started on it.
    Public Module Installation
        ''' <summary>The shared data folder of the installation the collection runs on.</summary>
        Public ReadOnly SharedFolder As String = Path.Combine(Path.GetTempPath(), "p093", Guid.NewGuid().ToString("N"))

        Private Const Vendor As String = "SOFTWARE\SELNOTIX"

        Public Sub Install(ByVal sharedFolder As String, Optional ByVal borderConnection As String = "Data Source=.")
            Directory.CreateDirectory(Path.Combine(sharedFolder, "EGLL"))
            Using root = Registry.LocalMachine.CreateSubKey(Vendor)
                root.SetValue("CurrentVersion", "8.0")
                root.CreateSubKey("8.0\InstallRoot").SetValue("SharedDataPath", sharedFolder)
                Dim nav = root.CreateSubKey("8.0\Common\NAV2\1")
                nav.SetValue("Name", "2612")
                nav.SetValue("ConnectionString", "Data Source=.")
                nav.SetValue("ValidFrom", DateTime.UtcNow.AddDays(-3).ToString("yyyy-MM-dd"))
                nav.SetValue("ValidTo", DateTime.UtcNow.AddDays(25).ToString("yyyy-MM-dd"))
                nav.SetValue("Created", DateTime.UtcNow.AddDays(-10).ToString("yyyy-MM-dd"))
                Dim border = root.CreateSubKey("8.0\Common\Border\1")
                border.SetValue("Name", "World")
                border.SetValue("ConnectionString", borderConnection)
                border.SetValue("ValidFrom", "2020-01-01")
                Dim intersection = root.CreateSubKey("8.0\Common\BorderIntersection\1")
                intersection.SetValue("Name", "World")
                intersection.SetValue("Directory", "GIS")
                intersection.SetValue("ConnectionString", "Data Source=.")
                Dim account = root.CreateSubKey("Accounts\1")
                account.SetValue("Name", "London Air")
                account.SetValue("ICAO_ID", "EGLL")
            End Using
            Using users = Registry.CurrentUser.CreateSubKey(Vendor & "\Users")
                users.SetValue("CurrentUser", "1")
                Dim user = users.CreateSubKey("1")
                user.SetValue("UserName", "LONanna")
                user.SetValue("Password", "#cHc=")
                user.SetValue("CurrentAccount", "1")
            End Using
            EApplication.StartApplication(New MManagerFactory())
            SelnoTix.Legacy.EApplicationAccessor.SetApplicationInstance(EApplication.Instance)
        End Sub

        ''' <summary>
        ''' An aircraft file (.ac6) in the assets of the user's account: 12 blocks of 1000 bytes with the texts at
        ''' their offsets (pairs of offset and text), the level table (block 10: 290 to 410) and the cruise speeds
        ''' (block 12: 440 to 470).
        ''' </summary>
        Public Sub WriteAircraftFile(ByVal user As ASInterfaces.UserInterfaces.IUser, ByVal name As String, ByVal ParamArray texts As Object())
            Dim blocks(12 * 1000 - 1) As Byte
            For i As Integer = 0 To texts.Length - 1 Step 2
                Text.Encoding.ASCII.GetBytes(CStr(texts(i + 1))).CopyTo(blocks, CInt(texts(i)))
            Next
            For i As Integer = 0 To 3
                BitConverter.GetBytes(CShort(290 + 40 * i)).CopyTo(blocks, 9 * 1000 + 99 + i * 30)
                BitConverter.GetBytes(CShort(440 + 10 * i)).CopyTo(blocks, 11 * 1000 + 99 + i * 40)
            Next
            Dim dir = SelnoTix.Legacy.PPS2CBSettings.AssetsDir(user.CurrentAccount)
            Directory.CreateDirectory(dir)
            File.WriteAllBytes(Path.Combine(dir, name & ".ac6"), blocks)
        End Sub

        ''' <summary>
        ''' Removes the installation's keys and shared data. The vendor key itself stays: the settings stores
        ''' keep it open, and Mono's registry reads nothing through a key that was deleted and made again.
        ''' </summary>
        Public Sub Remove(ByVal sharedFolder As String)
            If Directory.Exists(sharedFolder) Then
                Registry.LocalMachine.DeleteSubKeyTree(Vendor & "\8.0", False)
                Registry.LocalMachine.DeleteSubKeyTree(Vendor & "\Accounts", False)
                Registry.CurrentUser.DeleteSubKeyTree(Vendor & "\Users", False)
                Directory.Delete(sharedFolder, True)
            End If
        End Sub
    End Module

    ''' <summary>
    ''' The tests that read the installation's folders run in one collection on one installation, made
    ''' before the first and removed after the last: the settings managers keep what they read first.
    ''' </summary>
    <CollectionDefinition(InstalledSuite.Name)>
    Public Class InstalledSuite
        Implements ICollectionFixture(Of InstalledSuite), IDisposable

        Public Const Name As String = "Installed Fastrouting suite"

        Public Sub New()
            Installation.Install(Installation.SharedFolder)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Installation.Remove(Installation.SharedFolder)
        End Sub
    End Class
End Namespace
