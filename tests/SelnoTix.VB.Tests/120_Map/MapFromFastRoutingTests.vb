Imports PPSData.FastroutingData
Imports SelnoTix.Domain.Configurations.Entity.Settings.Install_meta_data
Imports SelnoTix.Legacy.Navigation
Imports SelnoTix.VB.Tests.FastroutingSharedData
Imports SelnoTix.VB.Tests.FastRoutingTests
Imports SelnoTix.VB.Tests.SqlServerStandIn
Imports SelnoTix.VB.Tests.SuitePrograms

Namespace MapTests
    ' The map's layers as FastRouting's start draws them (065's MainFormTests start it on an ini file
    ' that PPS writes, with the user's aircraft file: its cruise speed and ETOPS distances of 60 and 90).
    <Collection(InstalledSuite.Name)>
    Public Class MapFromFastRoutingTests
        Implements IClassFixture(Of BackEnd)

        Private ReadOnly StandIn As BackEnd

        Public Sub New(ByVal backEnd As BackEnd)
            StandIn = backEnd
        End Sub

        ' An ETOPS flight with Munich as its ETOPS airport gets the circles of the aircraft's ETOPS
        ' distances around it: a position 27 NM from Munich is inside, one 130 NM away is not.
        <Fact>
        Public Sub EtopsCirclesOfTheFlight()
            Dim inside As New List(Of Boolean)
            MainFormTests.Run(StandIn, MainFormTests.Flight("FFM UL975 TABUM MIQ").Concat({"ISEROPSFLIGHT;1", "EROPSAIRPORTLIST;EDDM"}).ToArray(),
                              Sub(main)
                                  Dim map = MainFormTests.MainMap(main)
                                  inside.Add(map.InsideErops(New clsPosition(48.8, 11.8)))
                                  inside.Add(map.InsideErops(New clsPosition(50.5, 11.8)))
                              End Sub)
            Assert.Equal({60, 90}, StartData.EtopsCertifications.Select(Function(c) c.Distance))
            Assert.Equal({True, False}, inside)
        End Sub

        ' A transatlantic flight (Frankfurt to New York in 40 days at 10:00, FL350) crosses 30W
        ' within the westbound tracks' validity (11:30 to 19:00: the aircraft's cruise speed times the
        ' crossing); track A of TRACKE.PPS becomes an organised track through its points of the data set.
        <Fact>
        Public Sub NatTracksOfATransatlanticFlight()
            Dim settings = CType(ASConfiguration.EApplication.GenericInstance.ApplicationSettings, SelnoTix.Domain.Configurations.EDomainSettings)
            If settings IsNot s_NatIn Then
                settings.AddNAV2DataSet(New ENAVDataSet("NAT", Date.Today.AddDays(30), Date.Today.AddDays(60), Date.Today.AddDays(20), "", CreateNatNav2()))
                s_NatIn = settings
            End If
            Dim std = Date.Today.AddDays(40)
            Dim day = std.ToString("MMM dd", Globalization.CultureInfo.InvariantCulture).ToUpperInvariant()
            Dim wx = SelnoTix.Legacy.PPS2CBSettings.WXDir
            Directory.CreateDirectory(wx)
            File.WriteAllText(Path.Combine(wx, "TRACKE.PPS"), String.Format("(NAT-1/1 TRACKS FLS 310/390 INCLUSIVE" & vbCrLf & "{0}/1130Z TO {0}/1900Z" & vbCrLf &
                              "PART ONE OF ONE PART-" & vbCrLf & "A PIKIL 5620N 5730N 5840N 5850N CARPE" & vbCrLf, day))
            File.WriteAllText(Path.Combine(wx, "TRACKC.PPS"), "")
            Dim tracks As List(Of String) = Nothing
            Try
                MainFormTests.Run(StandIn, {"ADEP;EDDF", "DEST;KJFK", "FLIGHTLEVEL;350", "STD;" & std.ToString("yyyyMMdd") & "1000", "ACFT;A320TEST", "ATCROUTE;NEWROUTE", "USER;LONanna"},
                                  Sub(main) tracks = DataLists.NATSRSList.Select(Function(t) t.Identifier & ": " & String.Join(" ", t.SRSPoints.Select(Function(p) p.ID).Where(Function(id) id <> ""))).ToList())
            Finally
                File.Delete(Path.Combine(wx, "TRACKE.PPS"))
                File.Delete(Path.Combine(wx, "TRACKC.PPS"))
            End Try
            Assert.Equal({"A: 5620N 5730N 5840N 5850N"}, tracks)
        End Sub
        Private Shared s_NatIn As Object

        ' Frankfurt, New York and the track's points.
        Private Shared Function CreateNatNav2() As String
            Dim db = SqlServer.NewDatabase("NAV2", "009_SelnoTixNavigationDatabase/database/NAV2.sql")
            Dim Point = Sub(id As Integer, ident As String, lat As Double, lon As Double, fir As String) SqlServer.Execute(db,
                "INSERT INTO [dbo].[Point] (Id, Latitude, Longitude, FIR, UIR, Identifier, ICAO, MagneticVariation, Frequency, Name) VALUES (@Id, @Lat, @Lon, @FIR, @FIR, @Ident, 'XX', '0', '', @Ident)",
                "@Id", id, "@Lat", lat, "@Lon", lon, "@FIR", fir, "@Ident", ident)
            SqlServer.Execute(db, "INSERT INTO SystemParameters (Id, positionfactor, ValidFrom, ValidTo, ProductionToolVersion) VALUES (1, 100, @From, @To, '7.1')",
                              "@From", Date.Today.AddDays(30), "@To", Date.Today.AddDays(60))
            Point(1, "EDDF", 50.033, 8.57, "EDGG") : Point(2, "KJFK", 40.64, -73.78, "KZNY")
            Point(10, "5620N", 56, -20, "EGGX") : Point(11, "5730N", 57, -30, "BIRD") : Point(12, "5840N", 58, -40, "CZQX") : Point(13, "5850N", 58, -50, "CZQX")
            SqlServer.Execute(db, "INSERT INTO Airport (Id, Point, IFR, AirportOfEntry, LongestRunway, AirportType, AirportElevation, IATA) VALUES (1, 1, 1, 1, '130', 0, 364, 'FRA'), (2, 2, 1, 1, '140', 0, 13, 'JFK')")
            SqlServer.Execute(db, "INSERT INTO Waypoint (Id, Point, WaypointType, UsageType) VALUES (1, 10, 'W', 2), (2, 11, 'W', 2), (3, 12, 'W', 2), (4, 13, 'W', 2)")
            Return SqlServer.ConnectionString(db)
        End Function
    End Class
End Namespace
