Imports ASConfiguration
Imports PPSCodeVerify
Imports SelnoTix.Foundation.ASWebServices

Namespace CodeVerify
    ' The module-licence check against the licence server stand-in, which refuses every account.
    ' The installation and its user are written to HKLM/HKCU SOFTWARE\SELNOTIX as the installer
    ' leaves them, and removed afterwards. It reads HKCU SOFTWARE\SELNOTIX while the legacy settings
    ' tests write below it, so the two classes run one after the other.
    <Collection("HKCU SELNOTIX")>
    Public Class VerifyTests
        Implements IClassFixture(Of SuitePrograms.BackEnd), IDisposable

        Private ReadOnly m_Shared As String = Path.Combine(Path.GetTempPath(), "p072", Guid.NewGuid().ToString("N"))
        Private ReadOnly StandIn As SuitePrograms.BackEnd

        Public Sub New(ByVal backEnd As SuitePrograms.BackEnd)
            StandIn = backEnd
        End Sub

        ' The verification up to the refusal: a code file without its fetch date is not trusted, so the account's
        ' codes are asked for anew; the licence server refuses, so no module is granted and no code
        ' file is written.
        <Fact>
        Public Sub ModuleCheckIsRefusedByTheLicenceServer()
            FastroutingSharedData.Installation.Install(m_Shared)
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

        ' With no network the check leaves the out-of-date notice for the account and grants nothing.
        <Fact>
        Public Sub OfflineCheckLeavesTheOutOfDateNotice()
            Dim codes As New Verify("Offline Air")

            Assert.Contains(ASMessage.Instance.Messages, Function(m) m.Contains("Offline Air") AndAlso Not m.Contains("&temp"))
            Assert.False(codes.ADS OrElse codes.NOTAM)
            Assert.False(codes.Succeded)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            FastroutingSharedData.Installation.Remove(m_Shared)
        End Sub
    End Class
End Namespace
