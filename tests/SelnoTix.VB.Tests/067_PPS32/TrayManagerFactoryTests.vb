Imports ASConfiguration
Imports ASInterfaces.ManagerInterfaces
Imports PPS32
Imports SelnoTix.Domain.Aircraft
Imports SelnoTix.VB.Tests.FastroutingSharedData

Namespace TrayTests
    ' The tray's manager factory builds 024's aircraft manager for the user of the installation that
    ' the Fastrouting tests run on (account EGLL); the manager reads the AC6 files of the account's Assets folder.
    <Collection(InstalledSuite.Name)>
    Public Class TrayManagerFactoryTests
        Private Shared Sub WriteAC6(ByVal folder As String, ByVal fileName As String, ByVal name As String, ByVal tail As String, ByVal type As String)
            Dim data(1999) As Byte
            Text.Encoding.ASCII.GetBytes(name).CopyTo(data, 99)
            Text.Encoding.ASCII.GetBytes(tail).CopyTo(data, 212)
            Text.Encoding.ASCII.GetBytes(tail.Replace("-", "")).CopyTo(data, 1000)
            Text.Encoding.ASCII.GetBytes(type).CopyTo(data, 1009)
            File.WriteAllBytes(Path.Combine(folder, fileName & ".ac6"), data)
        End Sub

        <Fact>
        Public Sub FactoryBuildsTheUsersAircraftManager()
            ' The application started anew on the collection's installation (a test of another collection may
            ' have started its own since). In a program the settings manager (028) is found beside the exe;
            ' the test host's folder is elsewhere, so its assembly is loaded here.
            Installation.Install(Installation.SharedFolder)
            Assert.NotNull(GetType(SelnoTix.Domain.Configurations.EDomainSettings).Assembly)
            Dim assets = Path.Combine(Installation.SharedFolder, "EGLL", "Assets")
            Directory.CreateDirectory(assets)
            Try
                WriteAC6(assets, "B737", "Boeing 737-800", "G-ABCD", "B738")
                Dim factory As New PPS32TrayManagerFactory()

                Dim manager = factory.CreateAircraftManager(EApplication.DefaultUserInstance)
                Assert.IsType(Of MAircraftManager)(manager)
                Dim aircraft = manager.GetAircraftRepository(True).GetAircraft("B737")
                Assert.Equal("G-ABCD", aircraft.TailNumber)
                Assert.Equal("B738", aircraft.ATCInfo.TypeOfAircraft)

                ' The factory's own Create method answers the repository's request for an aircraft manager.
                Assert.IsType(Of MAircraftManager)(factory.CreateManager(GetType(IMAircraftManager), EApplication.DefaultUserInstance))
            Finally
                Directory.Delete(assets, True)
            End Try
        End Sub
    End Class
End Namespace
