Imports ASConfiguration
Imports Microsoft.Win32
Imports PPSCodeVerify
Imports SelnoTix.Domain.ManagerFactory
Imports SelnoTix.Foundation.ASWebServices

Namespace CodeVerify
    ' The module-licence check against the licence server stand-in, which refuses every account.
    ' The installation and its user are written to HKLM/HKCU SOFTWARE\SELNOTIX as the installer
    ' leaves them, and removed afterwards. It reads HKCU SOFTWARE\SELNOTIX while the legacy settings
    ' tests write below it, so the two classes run one after the other.
    <Collection("HKCU SELNOTIX")>
    Public Class VerifyTests
        Implements IClassFixture(Of StandIn), IDisposable

        Private Const Vendor As String = "SOFTWARE\SELNOTIX"
        Private ReadOnly m_Shared As String = Path.Combine(Path.GetTempPath(), "p072", Guid.NewGuid().ToString("N"))
        Private ReadOnly StandIn As StandIn

        Public Sub New(ByVal backEnd As StandIn)
            StandIn = backEnd
        End Sub

        ' J1 up to the refusal: a code file without its fetch date is not trusted, so the account's
        ' codes are asked for anew; the licence server refuses, so no module is granted and no code
        ' file is written.
        <Fact>
        Public Sub ModuleCheckIsRefusedByTheLicenceServer()
            Install()
            EApplication.StartApplication(New MManagerFactory())
            EApplicationAccessor.SetApplicationInstance(EApplication.Instance)
            Assert.IsType(Of SelnoTix.Domain.Configurations.EDomainSettings)(EApplication.GenericInstance.ApplicationSettings)
            WebServiceFactoryFacade.RegisterCustomerCodeService(StandIn.Url("CustomerCodeService"))
            Connectivity.Network.IsConnected = True
            Dim account = MSettingsManager.Instance().GetAccountByPPSName("LONDON AIR")
            Dim codeFile = MFileLocationsManager.Instance().UserCodeXMLFilePath(account)
            Assert.Equal("UserCodes", Path.GetFileName(Path.GetDirectoryName(codeFile)))
            File.WriteAllText(codeFile, "<Codes><NOTAM>true</NOTAM></Codes>")
            Try
                Dim codes As New Verify("London Air")

                Assert.False(codes.Succeded)
                Assert.True(codes.UseOldCustomerCodes)
                Assert.NotEmpty(codes.ErrorMessage)
                Assert.False(codes.NOTAM OrElse codes.Crewbriefing OrElse codes.RiskAssessment)
                Assert.Equal(0, codes.MaxWeight)
                Assert.Equal("<Codes><NOTAM>true</NOTAM></Codes>", File.ReadAllText(codeFile))
                Assert.False(File.Exists(MFileLocationsManager.Instance().UserCodeCO6FilePath(account)))
            Finally
                Connectivity.Network.IsConnected = False
                File.Delete(codeFile)
            End Try
        End Sub

        ' J4: with no network the check leaves the out-of-date notice for the account and grants nothing.
        <Fact>
        Public Sub OfflineCheckLeavesTheOutOfDateNotice()
            Dim codes As New Verify("Offline Air")

            Assert.Contains(ASMessage.Instance.Messages, Function(m) m.Contains("Offline Air") AndAlso Not m.Contains("&temp"))
            Assert.False(codes.ADS OrElse codes.NOTAM)
            Assert.False(codes.Succeded)
        End Sub

        Private Sub Install()
            Directory.CreateDirectory(Path.Combine(m_Shared, "EGLL"))
            Using root = Registry.LocalMachine.CreateSubKey(Vendor)
                root.SetValue("CurrentVersion", "8.0")
                root.CreateSubKey("8.0\InstallRoot").SetValue("SharedDataPath", m_Shared)
                Dim nav = root.CreateSubKey("8.0\Common\NAV2\1")
                nav.SetValue("Name", "2401")
                nav.SetValue("ConnectionString", "Data Source=.")
                nav.SetValue("ValidFrom", "2024-01-25")
                nav.SetValue("ValidTo", "2024-02-21")
                Dim border = root.CreateSubKey("8.0\Common\Border\1")
                border.SetValue("Name", "World")
                border.SetValue("ConnectionString", "Data Source=.")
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
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If Directory.Exists(m_Shared) Then
                Registry.LocalMachine.DeleteSubKeyTree(Vendor, False)
                Registry.CurrentUser.DeleteSubKeyTree(Vendor & "\Users", False)
                Directory.Delete(m_Shared, True)
            End If
        End Sub
    End Class
End Namespace
