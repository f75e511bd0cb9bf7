Imports System.Drawing
Imports Map
Imports PPSData.FastroutingData
Imports SelnoTix.Legacy.MapItems
Imports SelnoTix.Legacy.Navigation
Imports SelnoTix.Legacy.NavItems
Imports SelnoTix.VB.Tests.FastroutingSharedData

Namespace MapTests
    ' The map on the installation of the collection: its airways come from the NAV2 data set that
    ' is installed for the day of the flight (MapNav2's, valid in March 2024).
    <Collection(InstalledSuite.Name)>
    Public Class MapRouteTests
        Private Shared s_InstalledIn As Object

        ' The data set is added to the application's settings in use; another class may start the application anew.
        Friend Shared Function Installed() As Boolean
            Dim settings = CType(ASConfiguration.EApplication.GenericInstance.ApplicationSettings, SelnoTix.Domain.Configurations.EDomainSettings)
            If settings IsNot s_InstalledIn Then
                settings.AddNAV2DataSet(MapNav2.DataSet())
                s_InstalledIn = settings
            End If
            Return True
        End Function

        Private Shared Function NewMap() As clsMap
            Assert.True(Installed())
            StartData.STDDate = New Date(2024, 3, 1, 9, 30, 0)
            StartData.ADEP = New clsAPT(New clsPosition(50.033, 8.57), "EDDF")
            StartData.DEST = New clsAPT(New clsPosition(48.354, 11.786), "EDDM")
            Return MapTests.NewMap()
        End Function

        ' The airways of the installed data set are drawn between their points.
        <Fact>
        Public Sub AirwaysAreDrawnFromTheInstalledDataSet()
            Dim map = NewMap()
            Dim water = map.Image.GetPixel(0, 0).ToArgb()
            ViewHandler.DrawAirway = True
            map.DrawAWYFromSQL("")
            Dim changed = Enumerable.Range(0, 11).Select(Function(i) MapTests.Pixel(map, 49.9 - 0.04 * i, 8.9 + 0.13 * i).ToArgb()).Count(Function(c) c <> water)
            Assert.True(changed > 5, changed & " of 11 points on ANEKI-TABUM drawn")
        End Sub

        ' An airway that ends at the current point is drawn from it as a connecting airway.
        <Fact>
        Public Sub ConnectingAirwayIsDrawnFromItsEnd()
            Dim map = NewMap()
            Dim water = map.Image.GetPixel(0, 0).ToArgb()
            StartData.FlightLevel = 350
            Common.CurrentItem = SelnoTix.NavigationDataManager.NavigationDataHelper.Instance(MapNav2.DataSet()).FindFirstNavMapItemFromNAV2("MIQ")
            Try
                map.DrawConnectingAirwaysFromSQL()
            Finally
                Common.CurrentItem = Nothing
            End Try
            Dim changed = Enumerable.Range(0, 11).Select(Function(i) MapTests.Pixel(map, 48.57 + 0.093 * i, 11.6 - 0.14 * i).ToArgb()).Count(Function(c) c <> water)
            Assert.True(changed > 5, changed & " of 11 points on MIQ-TABUM drawn")
        End Sub

        ' A point's airway adds its cruise table for the point when the flight leaves its region (Istanbul to
        ' Munich), and a route point on it makes that table the current one; within north-west Europe nothing is added.
        <Fact>
        Public Sub CruiseTableOfTheAirwayIsTaken()
            Dim map = NewMap()
            StartData.ADEP = New clsAPT(New clsPosition(41.26, 28.74), "LTFM") With {.FIR = "LTBB"}
            StartData.FlightLevel = 350
            PPSData.FastroutingData.RouteData.CruiseTableList.Clear()
            PPSData.CruiseTableHandler.CurrentCruiseTableList.Clear()
            map.UpdateCruiseTableListForNavItem("ANEKI", "UL975")
            Assert.Equal({"EE"}, PPSData.FastroutingData.RouteData.GetCruiseTableListForNavId("ANEKI"))
            map.DoCheckCruiseTables(New clsMapItem(New clsPosition(49.9, 8.9)) With {.Id = "ANEKI"})
            Assert.Equal({"EE"}, PPSData.CruiseTableHandler.CurrentCruiseTableList)

            PPSData.FastroutingData.RouteData.CruiseTableList.Clear()
            map = NewMap()
            map.UpdateCruiseTableListForNavItem("ANEKI", "UL975")
            Assert.Empty(PPSData.FastroutingData.RouteData.GetCruiseTableListForNavId("ANEKI"))
        End Sub

        ' A route leg to Munich is added to the route objects, announced, and the route distance counted from the departure;
        ' a leg to no item adds nothing.
        <Fact>
        Public Sub RouteLineIsAddedAndMeasured()
            Dim map = NewMap()
            Dim added As New List(Of clsMapItem)
            AddHandler map.Map_RouteObjectAdded, Sub(item) added.Add(item)
            Dim objects As New PPSData.clsRouteObjects()
            Dim munich As New clsMapItem(New clsAPT(New clsPosition(48.354, 11.786), "EDDM"))
            map.NewRouteLine(objects, StartData.ADEP.Position, munich, Color.Blue, False, True)
            map.NewRouteLine(objects, munich.Position, Nothing, Color.Blue, False, True)
            Assert.Same(munich, objects.Items.Single())
            Assert.Same(munich, added.Single())
            Assert.Equal(CInt(Math.Round(StartData.ADEP.Position.GCDistanceTo(munich.Position))), map.CalcRouteDistance(objects))
        End Sub

        ' Without a departure airport, a route of a STAR measures the STAR's own length.
        <Fact>
        Public Sub StarIsMeasuredWithoutDeparture()
            Dim map = NewMap()
            StartData.ADEP = Nothing
            Dim star = map.GetSTARFromId("EDDM", "MIQ1A")
            Dim objects As New PPSData.clsRouteObjects()
            objects.Add(New clsMapItem(star))
            Dim distance = map.CalcRouteDistance(objects)
            Assert.True(star.Dist > 0)
            Assert.Equal(CInt(Math.Round(star.Dist)), distance)
        End Sub

        ' A standard-route leg follows the shortest standard route between its points (here the other names them by
        ' another position form), and one taken by its id to a STAR ends on the STAR.
        <Fact>
        Public Sub StandardRouteLegsAreDrawn()
            Dim map = NewMap()
            Dim srs = Function(ids As String) New clsSRSData With {.SRSPoints = ids.Split(" "c).Select(Function(i) New clsSRSData.clsSRSPoint With {.ID = i, .Position = clsPosition.GetPositionFromString(i)}).ToList()}
            Dim list = DataLists.SRSList
            Dim objects As New PPSData.clsRouteObjects()
            DataLists.SRSList = New List(Of clsSRSData) From {srs("5000N00800E 52N012E 4900N01000E"), srs("50N008E 49N010E")}
            Try
                map.CreateRouteBySRS(objects, New clsMapItem(New clsPosition(50, 8)) With {.Id = "50N008E"}, New clsMapItem(New clsPosition(49, 10)) With {.Id = "49N010E"}, False)
                Assert.Equal("49N010E", objects.Items.Single().Id)
                Dim star As New clsStarData("EDDM", "MIQ1A", "26R", 0) With {.ArrPoints = New List(Of clsStarPoint) From {New clsStarPoint("TABUM", New clsPosition(49.5, 10.2), "EDMM")}}
                objects = New PPSData.clsRouteObjects()
                map.CreateRouteBySRS(objects, 1, New clsMapItem(New clsPosition(50.054, 8.637)) With {.Id = "FFM"}, New clsMapItem(star) With {.Type = MapItemType.XCHAR}, False)
                Assert.Equal({"ANEKI", "MIQ1A"}, objects.Items.Select(Function(i) i.Id))
            Finally
                DataLists.SRSList = list
            End Try
        End Sub

        ' The start-up airports by their ids: a user airport of the installed user-airport list (before NAV2),
        ' the other from NAV2.
        <Fact>
        Public Sub StartupAirportsComeFromTheUserAirportList()
            Dim account As New SelnoTix.Legacy.LegacyPPSAccount(1, "LON", True, "London Air", New SelnoTix.Utility.ASIoUtility.ASDirectory(Path.Combine(Installation.SharedFolder, "EGLL")))
            Dim user As New SelnoTix.Legacy.LegacyPPSUser(1, "LONanna", "pw", account, True)
            Using New InstalledUserAirports(user, "xusr;Home Field;N49.25;E9.5;2;600;2500;xus;strip")
                NewMap()
                Dim map As New clsMap(user)
                Dim mode = StartData.StartUpMode
                StartData.StartUpMode = PPSData.FastroutingMode.Regular
                StartData.StrAdep = "XUSR"
                StartData.StrDest = "EDDM"
                Try
                    map.LoadStartup()
                Finally
                    StartData.StartUpMode = mode
                End Try
                Assert.Equal("XUSR", StartData.ADEP.Id)
                Assert.Equal("Home Field", StartData.ADEP.Name)
                Assert.Equal(9.5, StartData.ADEP.Position.Longitude, 6)
                Assert.Equal(48.354, StartData.DEST.Position.Latitude, 3)
            End Using
        End Sub
    End Class
End Namespace
