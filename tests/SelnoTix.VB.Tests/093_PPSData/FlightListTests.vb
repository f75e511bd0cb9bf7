Imports PPSData
Imports SelnoTix.Domain.Configurations.Entity.Users
Imports SelnoTix.Domain.Users
Imports SelnoTix.Foundation.ASWebServices
Imports SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference
Imports SelnoTix.Utility.ASIoUtility

Namespace FastroutingSharedData
    ' The flight list's helpers; the aircraft of a flight comes from the REG/ of its latest filed plan,
    ' which the AMEXSY stand-in holds for flights 4711 and 9004 (stubs/ASWebServicesStandIn/data/amexsy_messages.txt).
    <Collection(InstalledSuite.Name)>
    Public Class FlightListTests
        Implements IClassFixture(Of SuitePrograms.BackEnd)

        Private ReadOnly m_User As New EUser(1, New EUserName("pilot1"), "secret1", New EAccount(1, "EDDF", "Frankfurt Air", New ASDirectory(Path.GetTempPath()), False))

        ''' <summary>
        ''' xUnit calls this constructor once for each test, so the service URL is registered again
        ''' before each test runs.
        ''' </summary>
        Public Sub New(ByVal backEnd As SuitePrograms.BackEnd)
            WebServiceFactoryFacade.RegisterAMEXSYService(backEnd.Url("AMEXSYService"))
        End Sub

        <Fact>
        Public Sub AircraftFromTheLatestFiledPlan()
            ' The folder may not exist yet, so it is created before any .ac6 file is written
            ' there.
            Dim assets = SelnoTix.Legacy.PPS2CBSettings.AssetsDir(Nothing)
            Directory.CreateDirectory(assets)
            Dim flight As New FPLListItem With {.Id = 4711, .ATCId = "DLH400", .ATCDep = "EDDF", .ATCDest = "EDDB"}
            ' With no .ac6 file in the folder, the plan's registration matches nothing and the
            ' result is an empty string.
            Assert.Equal("", FlightListMethods.GetFPLAcft(m_User, flight))
            File.WriteAllBytes(Path.Combine(assets, "IBA.ac6"), New Byte(0) {})
            Try
                Assert.Equal("IBA", FlightListMethods.GetFPLAcft(m_User, flight))
                File.WriteAllBytes(Path.Combine(assets, "DAIBA.ac6"), New Byte(0) {})
                ' Once both files exist, the full registration DAIBA wins over the shorter IBA.
                Assert.Equal("DAIBA", FlightListMethods.GetFPLAcft(m_User, flight))
                ' REG/ closes item 18 of flight 9004's plan: the ")" is no part of the registration
                File.WriteAllBytes(Path.Combine(assets, "LNCGO.ac6"), New Byte(0) {})
                ' A user of a different account is used to look up flight 9004.
                Dim cargo As New EUser(2, New EUserName("dispatch1"), "secret3", New EAccount(2, "EKCH", "Nordic Cargo", New ASDirectory(Path.GetTempPath()), False))
                Assert.Equal("LNCGO", FlightListMethods.GetFPLAcft(cargo, New FPLListItem With {.Id = 9004, .ATCId = "CGO21", .ATCDep = "EKCH", .ATCDest = "ENGM"}))
            Finally
                ' The files are deleted so that later tests start with none of these aircraft
                ' present.
                File.Delete(Path.Combine(assets, "IBA.ac6"))
                File.Delete(Path.Combine(assets, "DAIBA.ac6"))
                File.Delete(Path.Combine(assets, "LNCGO.ac6"))
            End Try
        End Sub

        <Fact>
        Public Sub DictionaryAndFuelValues()
            Dim values As New Dictionary(Of String, String) From {{"FUEL", "23,5"}}
            ' The key " fuel " still finds "FUEL", so the key is trimmed and matched whatever its
            ' case. A key that is not in the dictionary gives an empty string.
            Assert.Equal("23,5", FlightListMethods.GetValueFromDictionary(" fuel ", values))
            Assert.Equal("", FlightListMethods.GetValueFromDictionary("ATC", values))
            ' Either a comma or a point is read as the decimal mark, and the value is rounded to a
            ' whole number: 23,5 gives 24 and 23.4 gives 23. A value with no whole part, such as
            ' ",7", gives an empty string.
            Assert.Equal("24", FlightListMethods.GetFuelValue("23,5"))
            Assert.Equal("23", FlightListMethods.GetFuelValue("23.4"))
            Assert.Equal("", FlightListMethods.GetFuelValue(",7"))
        End Sub
    End Class
End Namespace
