' Writes the Fastrouting start file for a flight and checks that the returned argument is that
' file's quoted path. The factory is a shared singleton, so each test first points its IniFileDir
' at a fresh temp folder and Dispose clears it again. One test covers the ShowRoute file line by
' line. The other covers normal mode and a call that must fail when the target folder does not
' exist.
Imports PPSData
Imports SelnoTix.Domain.Aircraft
Imports SelnoTix.Domain.Configurations.Entity.Users
Imports SelnoTix.Domain.Users
Imports SelnoTix.NavigationDatabase.Entity
Imports SelnoTix.NavigationDatabase.Interfaces
Imports SelnoTix.Utility.ASIoUtility

Namespace FastroutingSharedData
    ' The Fastrouting start file written for a flight, handed back quoted as Fastrouting's argument.
    Public Class FastroutingIniTests
        Implements IDisposable

        ''' <summary>
        ''' xUnit builds a new instance for each test, so each test writes its Fastrouting.ini into
        ''' its own GUID-named folder.
        ''' </summary>
        Private ReadOnly m_Dir As String = Path.Combine(Path.GetTempPath(), "p093ini", Guid.NewGuid().ToString("N"))
        Private ReadOnly m_User As New EUser(1, New EUserName("pilot1"), "secret1", New EAccount(1, "EDDF", "Frankfurt Air", New ASDirectory(Path.GetTempPath()), False))

        Public Sub New()
            Directory.CreateDirectory(m_Dir)
            ' The factory is a singleton, so this setting is shared by every caller until Dispose
            ' resets it to Nothing.
            FastroutingIniFactory.Instance().IniFileDir = New ASDirectory(m_Dir)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            FastroutingIniFactory.Instance().IniFileDir = Nothing
            Directory.Delete(m_Dir, True)
        End Sub

        ''' <summary>
        ''' The ICAO code fills several fields of the point, and the ini's ADEP and DEST lines take
        ''' it from there.
        ''' </summary>
        Private Shared Function Airport(ByVal icao As String) As IAirport
            Return New EAirport(New EPoint(1, 50.0, 8.5, "EDGG", "", icao, icao, "", "", icao), True, "4000", AirportTypeEnum.AIRPORT, "364", True, "")
        End Function

        <Fact>
        Public Sub StartFileForAFlightToShowItsRoute()
            Dim id = Guid.NewGuid()
            ' In ShowRoute mode the route is written on the first line, after the mode name. The
            ' departure time is written as twelve digits, year down to minute, so 14:05 ends in
            ' 1405.
            Dim args = FastroutingIniFactory.Instance().GetFastRoutingArgs(FastroutingIniFactory.StartUpMode.ShowRoute, m_User, id,
                Airport("EDDF"), Airport("EDDB"), 350, New DateTime(2026, 12, 15, 14, 5, 0), New EAircraft With {.Name = "DAIBA"},
                New ASDirectory("/tmp/out"), True, "EDDH EDDL", "ANEKI Y221 ERNAS", "")
            Dim file = Path.Combine(m_Dir, "Fastrouting.ini")
            Assert.Equal("""" & file & """", args)
            Assert.Equal({"SHOWROUTE;ANEKI Y221 ERNAS", "UniqueId;" & id.ToString(), "ADEP;EDDF", "DEST;EDDB", "FLIGHTLEVEL;350",
                          "STD;202612151405", "ACFT;DAIBA", "OUTPUTDIR;/tmp/out", "ISEROPSFLIGHT;True", "EROPSAIRPORTLIST;EDDH EDDL", "USER;pilot1"},
                         IO.File.ReadAllLines(file))
        End Sub

        ' Normal mode writes no mode line and sends an empty route as NewRoute; a missing folder fails the call.
        <Fact>
        Public Sub NormalModeAndMissingFolder()
            ' This overload takes the airports and the aircraft as plain strings.
            FastroutingIniFactory.Instance().GetFastRoutingArgs(FastroutingIniFactory.StartUpMode.Normal, m_User, Guid.Empty,
                "EDDF", "EDDB", 300, DateTime.Today, "DAIBA", New ASDirectory(m_Dir), False, "", "", "")
            Dim lines = IO.File.ReadAllLines(Path.Combine(m_Dir, "Fastrouting.ini"))
            ' Normal mode writes no mode line, so the UniqueId line comes first.
            Assert.StartsWith("UniqueId;", lines(0))
            Assert.Contains("ATCROUTE;NewRoute", lines)

            FastroutingIniFactory.Instance().IniFileDir = New ASDirectory(Path.Combine(m_Dir, "gone"))
            ' Any exception is accepted, and Dispose still removes m_Dir.
            Assert.ThrowsAny(Of Exception)(Function() FastroutingIniFactory.Instance().GetFastRoutingArgs(FastroutingIniFactory.StartUpMode.ShowAirway,
                m_User, Guid.Empty, "EDDF", "EDDB", 300, DateTime.Today, "DAIBA", New ASDirectory(m_Dir), False, "", "", "UL607"))
        End Sub
    End Class
End Namespace
