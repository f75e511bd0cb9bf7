Imports SelnoTix.Legacy.AutorouteClasses
Imports SelnoTix.Legacy.Navigation
Imports SelnoTix.Legacy.NavItems
Imports SelnoTix.VB.Tests.SqlServerStandIn
Imports WebAutorouteGenerator

Namespace WebAutoroute
    ' The engine on a small NAV2 data set: Frankfurt and Munich, VORs FFM and MIQ, waypoints ANEKI
    ' and TABUM on airway UL975 FFM-ANEKI-TABUM-MIQ, and Frankfurt's SID ANEK1B from runway 25C to FFM,
    ' on to ANEKI by a transition flown by ATC.
    Public Class WebAutoRouteTests
        Private Shared ReadOnly s_Nav2 As New Lazy(Of String)(Function() SqlServer.ConnectionString(CreateNav2()))

        ' Makes the data set's database and returns its name.
        Private Shared Function CreateNav2() As String
            Dim db = SqlServer.NewDatabase("NAV2", "009_SelnoTixNavigationDatabase/database/NAV2.sql")
            Dim Point = Sub(id As Integer, ident As String, lat As Double, lon As Double, fir As String) SqlServer.Execute(db,
                "INSERT INTO [dbo].[Point] (Id, Latitude, Longitude, FIR, UIR, Identifier, ICAO, MagneticVariation, Frequency, Name) VALUES (@Id, @Lat, @Lon, @FIR, 'EDUU', @Ident, 'ED', '2', '114.2', @Ident)",
                "@Id", id, "@Lat", lat, "@Lon", lon, "@FIR", fir, "@Ident", ident)
            SqlServer.Execute(db, "INSERT INTO SystemParameters (Id, positionfactor, ValidFrom, ValidTo, ProductionToolVersion) VALUES (1, 100, @From, @To, '7.1')",
                              "@From", New Date(2024, 2, 22), "@To", New Date(2024, 3, 20))
            Point(1, "EDDF", 50.033, 8.57, "EDGG") : Point(3, "EDDM", 48.354, 11.786, "EDMM") : Point(2, "RW25C", 50.04, 8.587, "EDGG")
            Point(10, "ANEKI", 49.9, 8.9, "EDGG") : Point(11, "TABUM", 49.5, 10.2, "EDMM")
            Point(12, "FFM", 50.054, 8.637, "EDGG") : Point(13, "MIQ", 48.57, 11.6, "EDMM")
            SqlServer.Execute(db, "INSERT INTO Airport (Id, Point, IFR, AirportOfEntry, LongestRunway, AirportType, AirportElevation, IATA) VALUES (1, 1, 1, 1, '130', 0, 364, 'FRA'), (2, 3, 1, 0, '131', 0, 1487, 'MUC')")
            SqlServer.Execute(db, "INSERT INTO Waypoint (Id, Point, WaypointType, UsageType) VALUES (1, 10, 'W', 2), (2, 11, 'W', 2)")
            SqlServer.Execute(db, "INSERT INTO VHFNavaid (Id, Point, VHFType, IsVOR) VALUES (1, 12, 6, 1), (2, 13, 6, 1)")
            SqlServer.Execute(db, "INSERT INTO Airway (Id, Identifier, AreaCode) VALUES (7, 'UL975', 'EUR')")
            SqlServer.Execute(db, "INSERT INTO AirwaySegment (Id, Airway, [From], [To], Direction, Level, MaxFlightLevel, MinFlightLevel, MinFlightLevelReverse, RouteType, CruiseTable, [Order]) VALUES " &
                "(21, 7, 12, 10, 0, 2, 'FL460', 'FL100', 'FL100', 0, 'EE', 1), (22, 7, 10, 11, 0, 2, 'FL460', 'FL100', 'FL100', 0, 'EE', 2), (23, 7, 11, 13, 0, 2, 'FL460', 'FL100', 'FL100', 0, 'EE', 3)")
            SqlServer.Execute(db, "INSERT INTO Runway (Id, Airport, Point, Bearing, Length) VALUES (1, 1, 2, 249.5, 13123)")
            ' A multi-part departure (type 1): the complete procedure RW25C-FFM (transition type 5) and the enroute
            ' transition FFM-ANEKI (type 7), flown by ATC (ByATC 1).
            SqlServer.Execute(db, "INSERT INTO SIDSTAR (Id, Airport, Identifier, Arinc424Identifier, Type) VALUES (1, 1, 'ANEK1B', 'ANEK1B', 1)")
            SqlServer.Execute(db, "INSERT INTO SIDSTARPart (Id, Identifier, Type, TransitionType, ByATC, JetProp) VALUES (1, 'ANEK1B', 0, 5, 0, 0), (2, 'ANEK1B', 0, 7, 1, 0)")
            SqlServer.Execute(db, "INSERT INTO SIDSTARComposite (Id, SIDSTAR, SIDSTARPart) VALUES (1, 1, 1), (2, 1, 2)")
            SqlServer.Execute(db, "INSERT INTO SIDSTARPoint (Id, Point, DescCode) VALUES (1, 2, 'G'), (2, 12, 'V'), (3, 12, 'V'), (4, 10, 'E')")
            SqlServer.Execute(db, "INSERT INTO SIDSTARPartPathComposite (Id, SIDSTARPart, SIDSTARPoint, [Order]) VALUES (1, 1, 1, 1), (2, 1, 2, 2), (3, 2, 3, 1), (4, 2, 4, 2)")
            SqlServer.Execute(db, "INSERT INTO SIDSTARPartRunwayComposite (Id, SIDSTARPart, Runway) VALUES (1, 1, 1)")
            ' UL975 ANEKI-TABUM is a conditional route (category 2, no hours of its own) from FL100 to FL460.
            SqlServer.Execute(db, "INSERT INTO CDR (Id, Air_Route_Id, From_Point_Id, To_Point_Id, Min, Max, Monday, Tuesday, Wednesday, Thursday, Friday, Saturday, Sunday, CDR_Cat, Route) VALUES " &
                "(1, 'UL975', 'ANEKI', 'TABUM', 100, 460, '', '', '', '', '', '', '', '2', 'UL975'), (2, 'UL975', 'ANEKI', 'TABUM', 100, 460, '', '', '', '', '', '', '', '2', '/ANEKI/TABUM/')")
            Return db
        End Function

        ' The same data set with a direct leg FFM-TABUM of a VOR direct-leg type in EDGG, and the standard
        ' route EDDF-EDDM FFM UL975 MIQ.
        Private Shared ReadOnly s_Nav2WithDirectAndStandardRoutes As New Lazy(Of String)(
            Function()
                Dim db = CreateNav2()
                SqlServer.Execute(db, "INSERT INTO DCTSegmentCategory (CategoryId, DCTSegmentsCategory) VALUES (1, 'VOR')")
                SqlServer.Execute(db, "INSERT INTO DCTSegmentsTypes (DCTTrackType, DCTTrackTypeName, Description, DCTSegmentCategory) VALUES (5, 'VORDCT', 'VOR direct legs', 1)")
                SqlServer.Execute(db, "INSERT INTO DCTSegmentsFIR (Id, DCTSegmentTypeId, DCTSegmentFIR) VALUES (1, 5, 'EDGG')")
                SqlServer.Execute(db, "INSERT INTO DCTSegments (Id, Type, [From], [To], MinFlightLevel, MaxFlightLevel) VALUES (1, 5, 12, 11, 100, 460)")
                SqlServer.Execute(db, "INSERT INTO SRS (Id, From_pkt, To_pkt, From_FL, To_FL, SRS_route, Type, First_ptid, FirstPoint_Id, Last_ptid, LastPoint_Id, Weekend) " &
                    "VALUES (1, 'EDDF', 'EDDM', '100', '460', 'FFM UL975 MIQ', 'APTAPT', 'FFM', 12, 'MIQ', 13, 0)")
                SqlServer.Execute(db, "INSERT INTO SRS_RouteItems (Id, SRSId, Number, PointId) VALUES (1, 1, 1, 12), (2, 1, 2, 10), (3, 1, 3, 11), (4, 1, 4, 13)")
                Return SqlServer.ConnectionString(db)
            End Function)

        Private Shared Function StartData(Optional nav2 As String = Nothing) As clsAutorouteStartData
            Dim data As New clsAutorouteStartData(If(nav2, s_Nav2.Value), New clsAPT(New clsPosition(50.033, 8.57), "EDDF"),
                                                  New clsAPT(New clsPosition(48.354, 11.786), "EDDM"), AutorouteCalcMethod.Distance, 450, False, False)
            data.Flightlevel = 350
            data.STD = New Date(2024, 3, 1, 12, 0, 0)
            Return data
        End Function

        ' A route from EDDF to EDDM computed from the data set.
        <Fact>
        Public Sub WebAutoRouteFindsTheShortestRoute()
            Dim data = StartData()
            Dim generator As New WebAutorouteGenerator.WebAutoRouteGenerator(data)
            generator.WebAutoRoute(data)
            Assert.True(String.IsNullOrEmpty(generator.ErrorString), generator.ErrorString)
            ' The airway legs come from NAV2.
            Assert.Equal("UL975", data.AutoRouteSegments("ANEKI-TABUM").Airway)
            ' The route leaves by the SID, up to FFM (its transition on to ANEKI is flown by ATC), not by
            ' any point near Frankfurt.
            Dim departure = Assert.Single(data.FromItemList)
            Assert.Equal(("FFM", "ANEK1B"), (departure.Point.Identifier, departure.SID.Identifier))
            Assert.Equal("FFM, ANEKI, TABUM, EDDM", generator.ATCRoute)
            Dim legs = generator.GetShortestRoute().RouteStart.Concat(generator.GetShortestRoute().RouteSegments).ToList()
            Assert.Equal("EDDF", legs.First().FromPoint.Identifier)
            Assert.Equal(165.4, legs.Sum(Function(s) s.Dist), 1)
        End Sub

        ' A point on the not-via list is left out of the network: without ANEKI nothing leads on from
        ' FFM, where the SID ends, and no route is found.
        <Fact>
        Public Sub NotViaPointIsAvoided()
            Dim data = StartData()
            data.NotViaList.Add(SelnoTix.VB.Tests.LegacyAutorouteClasses.AutorouteClassesTests.Pt(10, "ANEKI", 49.9, 8.9))
            Dim generator As New WebAutorouteGenerator.WebAutoRouteGenerator(data)
            generator.WebAutoRoute(data)
            Assert.DoesNotContain(data.AutoRouteSegments.Keys, Function(k) k.Contains("ANEKI"))
            Assert.Contains("could not be generated", generator.ErrorString)
        End Sub

        ' With category 2 conditional routes taken as closed, the leg ANEKI-TABUM stays out of the network
        ' (the first test has it, open).
        <Fact>
        Public Sub ClosedConditionalRouteIsLeftOut()
            Dim data = StartData()
            data.CDR2Closed = True
            Dim generator As New WebAutorouteGenerator.WebAutoRouteGenerator(data)
            generator.WebAutoRoute(data)
            Assert.False(data.AutoRouteSegments.ContainsKey("ANEKI-TABUM"))
            Assert.True(data.AutoRouteSegments.ContainsKey("FFM-ANEKI"))
        End Sub

        ' The direct legs of NAV2 and the standard routes of the city pair join the network.
        <Fact>
        Public Sub DirectLegsAndStandardRoutesJoinTheNetwork()
            Dim data = StartData(s_Nav2WithDirectAndStandardRoutes.Value)
            Dim generator As New WebAutorouteGenerator.WebAutoRouteGenerator(data)
            generator.WebAutoRoute(data)
            Assert.True(String.IsNullOrEmpty(generator.ErrorString), generator.ErrorString)
            Assert.Equal(ASType.DCT, data.AutoRouteSegments("FFM-TABUM").Type)
            ' The standard route is one leg from its first to its last point, named by its id.
            Assert.Equal((ASType.SRS, "1"), (data.AutoRouteSegments("FFM-MIQ").Type, data.AutoRouteSegments("FFM-MIQ").Airway))
        End Sub

        ' From a searched position, temporary legs lead to the waypoints of NAV2 around it.
        <Fact>
        Public Sub SearchPointGetsLegsToTheWaypointsAround()
            Dim data = StartData()
            data.FromItem = New AutorouteStartItem(New SelnoTix.NavigationDatabase.Entity.EPoint(0, 49.7, 9.5, "EDGG", "", "SEARCH", "", "", "", "SEARCH")) With {.Type = AutorouteItemType.itSearchpoint}
            Dim segments = New AutorouteUDWPSegmentsFactory(data, New AutorouteNAVDataHelper(s_Nav2.Value)).CreateUDWPAutorouteSegments()
            Assert.Equal({"SEARCH-ANEKI", "SEARCH-FFM", "SEARCH-MIQ", "SEARCH-TABUM"}, segments.Keys.OrderBy(Function(k) k))
            Assert.All(segments.Values, Sub(s) Assert.Equal(ASType.atAUTOROUTEWaypointTemp, s.Type))
        End Sub

        ' A PACOTS track ANEKI-TABUM, not to be joined or left on the way, takes out of the network the legs
        ' that leave its first point or reach its last; a PACOTS route without points is passed over.
        <Fact>
        Public Sub PacotsTrackTakesOutTheLegsAtItsEnds()
            Dim data = StartData()
            Dim generator As New WebAutorouteGenerator.WebAutoRouteGenerator(data)
            generator.WebAutoRoute(data)
            Dim leg = data.AutoRouteSegments("ANEKI-TABUM")
            Dim track As New clsSRSData With {.Identifier = "PACOTS TRACK 1", .IsMNPSTrack = True}
            track.SRSPoints.AddRange({New clsSRSData.clsSRSPoint(1, leg.FromPoint), New clsSRSData.clsSRSPoint(2, leg.ToPoint)})
            data.PACOTSSRSList.AddRange({track, New clsSRSData With {.Identifier = "PACOTS ROUTE 2"}})
            Call New AutorouteSRSSegmentsFactory(data, New AutorouteNAVDataHelper(s_Nav2.Value)).CreateAutorouteSegmentsFromSRS()
            Assert.False(data.AutoRouteSegments.ContainsKey("ANEKI-TABUM"))
            Assert.True(data.AutoRouteSegments.ContainsKey("FFM-ANEKI"))
        End Sub
    End Class
End Namespace
