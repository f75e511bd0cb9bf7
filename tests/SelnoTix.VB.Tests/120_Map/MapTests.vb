Imports System.Data.SqlClient
Imports System.Drawing
Imports Map
Imports Microsoft.SqlServer.Types
Imports PPSData.FastroutingData
Imports SelnoTix.Domain.Configurations.Entity.Settings.Install_meta_data
Imports SelnoTix.Legacy.MapItems
Imports SelnoTix.Legacy.Navigation
Imports SelnoTix.Legacy.NavItems
Imports SelnoTix.VB.Tests.SqlServerStandIn

Namespace MapTests
    ' The FastRouting map drawn on its bitmap (no window is shown): the NAV2 data set of MapNav2 with
    ' the FIR EDGG (6-10E, 48-52N) and a border data set with one country, on the SQL Server stand-in.
    Public Class MapTests
        Private Shared ReadOnly s_Border As New Lazy(Of String)(AddressOf CreateBorder)

        Private Shared Sub Insert(ByVal connection As String, ByVal sql As String, ByVal wkt As String)
            Using c As New SqlConnection(connection), command As New SqlCommand(sql, c)
                command.Parameters.Add(New SqlParameter("@Shape", SqlDbType.Udt) With {.UdtTypeName = "geography", .Value = SqlGeography.Parse(wkt)})
                c.Open()
                command.ExecuteNonQuery()
            End Using
        End Sub

        Friend Shared Sub AddFir(ByVal connection As String)
            Insert(connection, "INSERT INTO Airspace (Id, ICAOCode, Name, FIRUpperLimitFl, UIRLowerLimitFl, UIRUpperLimitFl, AirspaceAddress, AirspaceType, SQLGeography, SmallerSQLGeography, BufferedSQLGeography) " &
                   "VALUES (1, 'EDGG', 'LANGEN', 245, 245, 660, 'EDGG', 0, @Shape, @Shape, @Shape)", "POLYGON((6 48, 10 48, 10 52, 6 52, 6 48))")
        End Sub

        Private Shared Function CreateBorder() As String
            Dim db = SqlServer.NewDatabase("Border", "078_ASGISFoundationv01/src/Database/GIS.sql")
            Insert(SqlServer.ConnectionString(db), "INSERT INTO COUNTRIES (ID, GEOUNITCODE, TERRITORYID, COUNTRYTYPEID, METADATA, COUNTRYSURFACE) VALUES (1, 'LU', 1, 3, '<m name=""Luxembourg""/>', @Shape)",
                   "POLYGON((5.7 49.4, 6.5 49.4, 6.5 50.2, 5.7 50.2, 5.7 49.4))")
            Return SqlServer.ConnectionString(db)
        End Function

        ' A map of 46-54N, 4-15E on a 400x300 bitmap, over the test data sets.
        Friend Shared Function NewMap() As clsMap
            ValneMexTests.Display.Ensure()
            StartData.NAVDataSet = MapNav2.DataSet()
            StartData.BorderDataSet = New EBorderDataSet("World", New Date(2020, 1, 1), New Date(2099, 1, 1), New Date(2020, 1, 1), "", s_Border.Value)
            StartData.OrigBLPos = New clsPosition(46, 4)
            StartData.OrigTRPos = New clsPosition(54, 15)
            ViewHandler.CurrentView = New PPSData.clsView()
            Dim map As New clsMap(Nothing)
            map.Size = New Size(400, 300)
            map.Initialize(New clsPosition(46, 4), New clsPosition(54, 15), True)
            Return map
        End Function

        Friend Shared Function Pixel(ByVal map As clsMap, ByVal lat As Double, ByVal lon As Double) As Color
            Dim p = MapData.NewMapPoint(New clsPosition(lat, lon))
            Return map.Image.GetPixel(CInt(p.x), CInt(p.y))
        End Function

        ' FIR outlines and country borders come from their databases onto the bitmap, which is saved as a picture.
        <Fact>
        Public Sub FirAndBorderAreDrawnAndSaved()
            Dim map = NewMap()
            Dim water = map.Image.GetPixel(200, 150).ToArgb()
            ViewHandler.DrawFIR = True
            ViewHandler.DrawChart = True
            map.DrawFIRFromSQL()
            map.DrawBorderFromSQL()
            Assert.NotEqual(water, Pixel(map, 48, 8).ToArgb())
            Assert.NotEqual(water, Pixel(map, 49.4, 6.1).ToArgb())
            Assert.Equal(water, Pixel(map, 50, 8).ToArgb())
            Dim file = Path.Combine(Path.GetTempPath(), "map120-" & Guid.NewGuid().ToString("N") & ".png")
            map.SaveToFile(file)
            Using saved As New Bitmap(file)
                Assert.Equal(400, saved.Width)
            End Using
            IO.File.Delete(file)
        End Sub

        ' With only the chart fill on, the country is filled without its outline.
        <Fact>
        Public Sub BorderIsFilledWithoutOutline()
            Dim map = NewMap()
            Dim water = Pixel(map, 49.8, 6.1).ToArgb()
            ViewHandler.DrawChartLine = False
            map.DrawBorderFromSQL()
            Assert.NotEqual(water, Pixel(map, 49.8, 6.1).ToArgb())
        End Sub

        ' A view across the date line up to 89N reads the grid MORA of each square east of 180 from
        ' its own cell and draws it in that square (here 85-86N, 178-177W, inside its grid lines).
        <Fact>
        Public Sub GridMoraAcrossTheDateLine()
            Dim map = NewMap()
            map.Initialize(New clsPosition(80, 175), New clsPosition(89, -175), True)
            Dim water = map.Image.GetPixel(0, 0).ToArgb()
            DataLists.GridMoraList = Enumerable.Range(0, 64800).ToDictionary(Function(i) i, Function(i) 120)
            ViewHandler.LoadGRIDMora = True
            GetType(clsMap).GetMethod("CreateGrid", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(map, Nothing)
            DataLists.GridMoraList.Clear()
            Dim sw = MapData.NewMapPoint(New clsPosition(85, -178)), ne = MapData.NewMapPoint(New clsPosition(86, -177))
            Assert.Contains(Enumerable.Range(CInt(sw.x) + 3, CInt(ne.x - sw.x) - 6), Function(x) Enumerable.Range(CInt(ne.y) + 3, CInt(sw.y - ne.y) - 6).Any(Function(y) map.Image.GetPixel(x, y).ToArgb() <> water))
        End Sub

        ' An airway whose next point lies over 500 NM from the one before is not drawn across that gap;
        ' its connected part is.
        <Fact>
        Public Sub DisconnectedAirwayIsNotDrawnAcrossTheGap()
            Dim map = NewMap()
            Dim water = map.Image.GetPixel(0, 0).ToArgb()
            Dim pts = {New clsPosition(46.6, 4.3), New clsPosition(46.5, 5.5), New clsPosition(53.8, 14.8)}
            Dim awy As New clsAirWay("UZ1")
            For Each p In pts
                awy.AddSegment(New clsAirWaySegment("UZ1", "P" & p.Longitude, "", 100, 460, "", 90, "", "ED", p.Latitude, p.Longitude, "", "EDGG"))
            Next
            Dim mode = StartData.StartUpMode
            StartData.StartUpMode = PPSData.FastroutingMode.Fastrouting
            StartData.ADEP = New clsAPT(pts(0), "AAAA") With {.FIR = "EDGG"}
            StartData.DEST = New clsAPT(pts(2), "CCCC") With {.FIR = "EDGG"}
            StartData.GCRouteDistanceBuffer = 10
            StartData.FlightLevel = 350
            ViewHandler.DrawAirway = True
            Try
                map.DrawAirWay(awy, Nothing)
            Finally
                StartData.StartUpMode = mode
            End Try
            Dim drawn = Function(a As clsPosition, b As clsPosition) Enumerable.Range(1, 9).Count(Function(i) Pixel(map, a.Latitude + (b.Latitude - a.Latitude) * i / 10, a.Longitude + (b.Longitude - a.Longitude) * i / 10).ToArgb() <> water)
            Assert.True(drawn(pts(0), pts(1)) > 5)
            Assert.Equal(0, drawn(pts(1), pts(2)))
        End Sub

        ' A segment whose check fails (here, no departure airport set) is reported, not left out of
        ' the airway without a word.
        <Fact>
        Public Sub FailedAirwayCheckIsReported()
            Dim map = NewMap()
            Dim awy As New clsAirWay("UZ2")
            awy.AddSegment(New clsAirWaySegment("UZ2", "Q1", "", 100, 460, "", 90, "", "ED", 47, 5, "", "EDGG"))
            awy.AddSegment(New clsAirWaySegment("UZ2", "Q2", "", 100, 460, "", 90, "", "ED", 47, 6, "", "EDGG"))
            Dim mode = StartData.StartUpMode
            StartData.StartUpMode = PPSData.FastroutingMode.Fastrouting
            StartData.ADEP = Nothing
            ViewHandler.DrawAirway = True
            Try
                Assert.ThrowsAny(Of Exception)(Function() map.DrawAirWay(awy, Nothing))
            Finally
                StartData.StartUpMode = mode
            End Try
        End Sub

        ' A bull's eye is kept with the user graphics and drawn at its position.
        <Fact>
        Public Sub BullsEyeIsKeptAndDrawn()
            Dim map = NewMap()
            Dim before = map.Image.GetPixel(0, 0).ToArgb()
            map.NewBullsEye(New clsPosition(50, 10), "")
            Dim bullsEye = DataLists.UserGraphics.OfType(Of clsUserGraphics)().Last()
            Assert.StartsWith("BULLSEYE", bullsEye.Id)
            Dim centre = MapData.NewMapPoint(New clsPosition(50, 10))
            Assert.NotEqual(before, map.Image.GetPixel(CInt(centre.x) + 15, CInt(centre.y)).ToArgb())
        End Sub

        ' The standard routes between the airports at the flight level, from NAV2.
        <Fact>
        Public Sub StandardRoutesAreLoaded()
            Dim map = NewMap()
            Dim nav = SelnoTix.NavigationDataManager.NavigationDataHelper.Instance(MapNav2.DataSet())
            StartData.ADEP = nav.FindApt("EDDF")
            StartData.DEST = nav.FindApt("EDDM")
            StartData.FlightLevel = 350
            DataLists.SRSList.Clear()
            map.LoadSRS()
            Dim srs = DataLists.SRSList.Single()
            Assert.Equal({"FFM", "ANEKI", "TABUM", "MIQ"}, srs.SRSPoints.Select(Function(p) p.ID))
        End Sub

        ' Courses, distances and flight times.
        <Fact>
        Public Sub GeometryHelpers()
            Dim map = NewMap()
            Assert.Equal(20, map.CourseDiff(350, 10))
            Assert.Equal(60, map.DistNM(map.DistRad(60)), 6)
            Assert.Equal(80, map.TimeDistance(600, 450), 6)
        End Sub

        ' The SIDs and STARs of the airports from NAV2 (the longest SID to a point, a STAR given by ATC only);
        ' a closed SID is not available on the days its closure applies, another SID is.
        <Fact>
        Public Sub SidStarAvailability()
            Dim map = NewMap()
            Dim nav = SelnoTix.NavigationDataManager.NavigationDataHelper.Instance(MapNav2.DataSet())
            ' The legacy SID name carries its last point in full.
            Assert.Equal("ANEKI1A", map.GetLongestSID("EDDF", "ANEKI").ID)
            Assert.Equal("ANEKI", map.GetSIDFromId("EDDF", "ANEK1A").LastPoint().ID)
            Assert.False(map.IsSIDByATCOnly(nav.FindApt("EDDF"), "ANEK1A"))
            Assert.True(map.IsSTARByATCOnly(nav.FindApt("EDDM"), "MIQ1A", "TABUM"))
            Dim closure As New clsSIDSTARClosure("SID", "ANEKI", "ANEK1A", "EDDF", True) With {.FromToAPT = "", .DOW = "12345", .ValidFrom = "2024-02-01", .ValidTo = "2024-03-31"}
            Dim closures As New List(Of clsSIDSTARClosure) From {closure}
            Dim adep As New clsAPT(New clsPosition(50.03, 8.57), "EDDF")
            Dim dest As New clsAPT(New clsPosition(48.35, 11.79), "EDDM")
            ' Friday 1 March 2024 is within the closure, Saturday 2 March is not.
            Assert.False(clsMap.IsSIDAvailable(closures, New Date(2024, 3, 1), adep, dest, "ANEK1A", "ANEKI", "A320"))
            Assert.True(clsMap.IsSIDAvailable(closures, New Date(2024, 3, 2), adep, dest, "ANEK1A", "ANEKI", "A320"))
            Assert.True(clsMap.IsSIDAvailable(closures, New Date(2024, 3, 1), adep, dest, "TOBA2B", "TOBAK", "A320"))
        End Sub

        ' A SID drawn with departure points shown labels its last point (DEP) beside that point.
        <Fact>
        Public Sub SidLabelsItsLastPoint()
            Dim map = NewMap()
            Dim water = map.Image.GetPixel(0, 0).ToArgb()
            Dim nav = SelnoTix.NavigationDataManager.NavigationDataHelper.Instance(MapNav2.DataSet())
            StartData.ADEP = nav.FindApt("EDDF")
            StartData.DEST = nav.FindApt("EDDM")
            StartData.STDDate = New Date(2024, 3, 1, 9, 30, 0)
            StartData.ACFTType = "A320"
            Dim sid = map.GetSIDFromId("EDDF", "ANEK1A")
            ViewHandler.DrawDepPoints = True
            DataLists.SIDSTARCSVList.Add(New clsSIDSTARClosure("STAR", "XXX", "XXX1A", "XXXX", True))
            Try
                GetType(clsMap).GetMethod("DrawSid", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(map, {New clsMapItem(sid)})
            Finally
                DataLists.SIDSTARCSVList.Clear()
            End Try
            Dim p = MapData.NewMapPoint(sid.LastPoint().Position)
            Dim drawn = Enumerable.Range(CInt(p.x), 60).Count(Function(x) Enumerable.Range(CInt(p.y) - 20, 30).Any(Function(y) map.Image.GetPixel(x, y).ToArgb() <> water))
            Assert.True(drawn > 5, drawn & " columns right of ANEKI drawn")
        End Sub

        Private Shared Sub Mouse(ByVal map As clsMap, ByVal name As String, ByVal button As Windows.Forms.MouseButtons, ByVal x As Integer, ByVal y As Integer)
            GetType(Windows.Forms.Control).GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(map.PBox, {New Windows.Forms.MouseEventArgs(button, 1, x, y, 0)})
        End Sub

        ' Once the map has loaded, a press and release is a click at the position under the
        ' pointer; a press, a move beyond the drag box with the button down and a release is a drop
        ' at the release point, and no click.
        <Fact>
        Public Sub ClickAndDropOnTheMap()
            Dim map = NewMap()
            ' loaded, as its first update leaves it
            map.Loading = False
            Dim clicked As New List(Of clsPosition), dropped As New List(Of clsPosition)
            AddHandler map.Map_Clicked, Sub(pos, e) clicked.Add(pos)
            AddHandler map.Map_DragDrop, Sub(pos) dropped.Add(pos)
            Mouse(map, "OnMouseMove", Windows.Forms.MouseButtons.None, 200, 150)
            Mouse(map, "OnMouseDown", Windows.Forms.MouseButtons.Left, 200, 150)
            Mouse(map, "OnMouseUp", Windows.Forms.MouseButtons.Left, 200, 150)
            Dim under = MapData.NewMapPoint(New clsPoint(200, map.MapHeight - 150)).Position
            Assert.Equal(under.Latitude, clicked.Single().Latitude, 6)
            Assert.Equal(under.Longitude, clicked.Single().Longitude, 6)
            Assert.InRange(under.Latitude, 46, 54)

            Mouse(map, "OnMouseDown", Windows.Forms.MouseButtons.Left, 100, 100)
            Mouse(map, "OnMouseMove", Windows.Forms.MouseButtons.Left, 160, 100)
            Mouse(map, "OnMouseUp", Windows.Forms.MouseButtons.Left, 160, 100)
            Assert.Single(clicked)
            Assert.Equal(MapData.NewMapPoint(New clsPoint(160, map.MapHeight - 100)).Position.Longitude, dropped.Single().Longitude, 6)
        End Sub

        ' The airports are found in NAV2 by their ids (an unknown id gives none); with both
        ' given, the start lays the great circle between them on the map and keeps its course.
        <Fact>
        Public Sub StartupDrawsTheGreatCircleBetweenTheAirports()
            Dim map = NewMap()
            Dim eddf = map.FindAPT("EDDF"), eddm = map.FindAPT("EDDM")
            Assert.Equal(48.354, eddm.Position.Latitude, 3)
            Assert.Null(map.FindAPT("XXXX"))
            Dim water = map.Image.GetPixel(0, 0).ToArgb()
            StartData.ADEP = eddf
            StartData.DEST = eddm
            MapData.GCRouteCourse = 0
            map.CreateStartup()
            map.Refresh()
            Assert.Equal(eddf.Position.CourseTo(eddm.Position), MapData.GCRouteCourse, 6)
            Dim onTrack = Enumerable.Range(1, 9).Select(Function(i) eddf.Position.FindIntermediateGCPosition(eddm.Position, i, 10))
            Dim drawn = onTrack.Count(Function(p) Pixel(map, p.Latitude, p.Longitude).ToArgb() <> water)
            Assert.True(drawn > 5, drawn & " of 9 points on the great circle drawn")
        End Sub
    End Class
End Namespace
