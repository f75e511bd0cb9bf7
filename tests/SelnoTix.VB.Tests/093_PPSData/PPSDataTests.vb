Imports PPSData
Imports PPSData.FastroutingData
Imports SelnoTix.Domain.Configurations.Entity.Settings.Install_meta_data
Imports SelnoTix.Legacy.MapItems
Imports SelnoTix.Legacy.Navigation
Imports SelnoTix.Legacy.NavItems

Namespace FastroutingSharedData
    ' Fastrouting's shared state and file readers that need no installation.
    Public Class PPSDataTests
        Private ReadOnly m_Dir As String = Path.Combine(Path.GetTempPath(), "p093", Guid.NewGuid().ToString("N"))

        ' Speeds, levels and altitudes convert both ways; the STD date is the session's.
        <Fact>
        Public Sub SessionUnitsAndSTD()
            Assert.Equal(200, Common.GetSpeedKmt(370))
            Assert.Equal(370, Common.GetSpeedKnots(200))
            Assert.Equal(1067, Common.GetAltitudeMeters(350))
            Assert.Equal(350, Common.GetFL(1067))
            Assert.Equal(355, Common.GetFL(Common.GetAltitudeMeters(355)))
            Common.SetSTDDate(New Date(2026, 12, 15))
            Assert.Equal(New Date(2026, 12, 15), StartData.STDDate)
        End Sub

        ' The map box around two positions; a position inside it is on the map, one far away is not.
        <Fact>
        Public Sub MapScaleAndArea()
            Dim list = MapData.GetStartEndPos(New clsPosition(50, 8), New clsPosition(52, 13), True)
            Assert.Equal(50.0F, list(0).Latitude)
            Assert.Equal(13.0F, list(1).Longitude)
            MapData.MapWidth = 800 : MapData.MapHeight = 600
            MapData.SetScale(New clsPosition(50, 8), New clsPosition(52, 13), True)
            Assert.True(MapData.InsideMapArea(New clsPosition(51, 10)))
            Assert.False(MapData.InsideMapArea(New clsPosition(-30, 150)))
        End Sub

        ' The route data set keeps airway, point and levels per row; rows can be read and deleted.
        <Fact>
        Public Sub RouteDataSet()
            Dim ds = RouteData.CreateRouteDataSet()
            RouteData.AddToRouteDS(ds, "", "EDDF", "350", "350", 0, "")
            RouteData.AddToRouteDS(ds, "UL602", "ABC", "370", "360", 0, "R")
            Assert.Equal("UL602", RouteData.GetRouteAirway(ds, 1))
            Assert.Equal(370, RouteData.GetRouteFlightLevel(ds, 1))
            Assert.Equal(360, RouteData.GetRouteATCFlightLevel(ds, 1))
            RouteData.DeleteFromDSRoute(ds, 0)
            Assert.Equal(1, ds.Tables(0).Rows.Count)
        End Sub

        ' The lat/lon criterion of a data set, across the date line too; the map shape of a nav item.
        <Fact>
        Public Sub NavDataPerDataSet()
            Dim dataSet As New ENAVDataSet("2612", Date.Today, Date.Today.AddDays(28), Date.Today, "", "Data Source=.")
            Dim sql = SQLData.Instance(dataSet)
            Assert.Equal(" AND (Lat Between 5000 and 5200)  AND (Lon Between 800 and 1300) ", sql.GetMapLatLonKrit(Enums.SQLCriteriaType.SQL, 5000, 800, 5200, 1300))
            Assert.Contains("(Lon Between 17000 and 18000) or (Lon Between -18000 and -17000)", sql.GetMapLatLonKrit(Enums.SQLCriteriaType.SQL, 5000, 17000, 5200, -17000))
            Assert.Equal("5000, 800, 5200, 1300", sql.GetMapLatLonKrit(Enums.SQLCriteriaType.StoredProcedure, 5000, 800, 5200, 1300))
            Dim shape = NAVData.Instance(dataSet).GetMapShape(New clsMapItem(New clsAPT(New clsPosition(50, 8), "EDDF")))
            Assert.NotNull(shape)
        End Sub

        ' User waypoints: the nearest one within the search precision, and the temporary-id check.
        <Fact>
        Public Sub UserWaypoints()
            FastroutingData.DataLists.UDWPList.Clear()
            UDWPData.AddUDWP(New clsMapItem(New clsUDWP(New clsPosition(50, 8), "WP1")))
            UDWPData.AddUDWP(New clsMapItem(New clsUDWP(New clsPosition(50.05, 8), "WP2")))
            StartData.FindNavPrecision = 10
            Assert.Equal("WP2", UDWPData.GetUDWP(New clsPosition(50.06, 8)).Id)
            Assert.Null(UDWPData.GetUDWP(New clsPosition(55, 8)))
            Assert.True(UDWPData.IsUDWP("WP1"))
            Assert.False(UDWPData.IsUDWP("XYZ"))
        End Sub

        ' A NAT message gives its tracks and the NAR routes, and the header the validity.
        <Fact>
        Public Sub OrganisedTrackMessages()
            Directory.CreateDirectory(m_Dir)
            Dim file = Path.Combine(m_Dir, "nat.txt")
            IO.File.WriteAllText(file, "(NAT-1/2 TRACKS FLS 310/390 INCLUSIVE" & vbCrLf &
                                 "DEC 15/0100Z TO DEC 15/0800Z" & vbCrLf &
                                 "PART ONE OF TWO PARTS-" & vbCrLf &
                                 "A PIKIL 56/20 57/30 58/40 58/50 CARPE" & vbCrLf &
                                 "NAR N123B N125A-" & vbCrLf &
                                 "B RESNO 55/20 56/30 57/40 57/50 JANJO" & vbCrLf)
            Dim reader As New clsNATFile()
            Dim tracks = reader.Load(file.Replace("/", "\"))
            Assert.Equal({"A", "NAT NAR N123B", "NAT NAR N125A", "B"}, tracks.Select(Function(t) t.ID))
            Assert.Equal(-30.0F, tracks(0).NATPoints(2).Position.Longitude)
            Assert.Equal(2, tracks(0).NATNAR.NATList.Count)
            ' the day-first header form
            reader.LoadNATHeader("(NAT-1/2 TRACKS" & vbCrLf & "15 DEC 0100Z TO 15 DEC 0800Z" & vbCrLf & "PART ONE OF TWO PARTS-" & vbCrLf)
            Assert.Equal({12, 15, 1}, {reader.ValidFrom.Month, reader.ValidFrom.Day, reader.ValidFrom.Hour})
            Assert.Equal(8, reader.ValidTo.Hour)
        End Sub

        ' A stored route is written as its fixed-width line and read back from it.
        <Fact>
        Public Sub StoredRouteLineRoundTrip()
            Dim item As New ClsRouteListItem() With {.Adep = "EDDF", .Dest = "EDDB", .RouteName = "FRABER", .Flightlevel = "350",
                                                     .Remarks = "via UL602", .Route = "EDDF UL602 ABC EDDB", .ValidFrom = New Date(2026, 1, 1), .ValidTo = Date.MaxValue,
                                                     .OprValidTo = Date.MaxValue}
            Dim line = item.GetStoredRouteFileLine()
            Dim read As New ClsRouteListItem(line)
            Assert.Equal("EDDB", read.Dest)
            Assert.Equal("FRABER", read.RouteName)
            Assert.Equal("via UL602", read.Remarks)
            Assert.Equal(New Date(2026, 1, 1), read.ValidFrom)
            Assert.Equal("EDDF UL602 ABC EDDB", read.Route)
        End Sub

        ' Unit factors.
        <Fact>
        Public Sub UnitFactors()
            Assert.Equal(1000.0, PPSSettings.KgToLbs(PPSSettings.LbsToKg(1000)), 6)
            Assert.Equal(100.0, PPSSettings.LiterToGallons(PPSSettings.GallonsToLiter(100)), 6)
            Assert.Equal(3.785, PPSSettings.GallonsToLiter(1), 3)
            Assert.Equal(794.0, PPSSettings.JetFuelLiterToKg(1000), 6)
            Assert.Equal(1000.0, PPSSettings.JetFuelKgToLiter(794), 6)
        End Sub
    End Class
End Namespace
