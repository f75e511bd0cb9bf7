Imports System.Windows.Forms
Imports FastRouting
Imports PPSData.FastroutingData
Imports SelnoTix.Business.Configuration
Imports SelnoTix.Foundation.ASWebServices
Imports SelnoTix.Legacy.MapItems
Imports SelnoTix.Legacy.Navigation
Imports SelnoTix.VB.Tests.FastroutingSharedData
Imports SelnoTix.VB.Tests.MapTests
Imports SelnoTix.VB.Tests.SuitePrograms

Namespace FastRoutingTests
    ' FastRouting started as the planning program starts it in a window of its own (frmMain.Main on the
    ' ini file that PPS writes), on the installation of the collection with MapNav2's data set for the
    ' flight's day (1 March 2024) and the user's aircraft file; the host's configuration comes from the
    ' stand-in back-end. While the window is shown, the test's drive answers it and each dialog that it
    ' opens; closing the window ends the start.
    <Collection(InstalledSuite.Name)>
    Public Class MainFormTests
        Implements IClassFixture(Of BackEnd)

        Private ReadOnly StandIn As BackEnd

        Public Sub New(ByVal backEnd As BackEnd)
            StandIn = backEnd
        End Sub

        Friend Shared Function User() As ASInterfaces.UserInterfaces.IUser
            Return SelnoTix.Legacy.PPS2CBSettings.GetUserByUserName("LONanna")
        End Function

        ' The user's aircraft A320TEST: its type (block 2) and two ETOPS minutes and distances (block 1): 60 and 90 NM.
        Friend Shared Sub InstallAircraft()
            Installation.WriteAircraftFile(User(), "A320TEST", 1009, "A320", 394, "00600060", 402, "01200090")
        End Sub

        ' Starts FastRouting on an ini file of the lines (a drive-qualified path, as PPS gives it) and
        ' gives each modal window to the drive (the main window first).
        Private Shared Sub Run(ByVal standIn As BackEnd, ByVal lines As String(), ByVal drive As Func(Of Form, Boolean))
            ValneMexTests.Display.Ensure()
            Assert.True(MapRouteTests.Installed())
            ' The host's part: the configuration from the stand-in back-end and the account's corporate settings.
            Dim account = User().CurrentAccount
            Dim folder = Directory.CreateDirectory(SelnoTix.Legacy.PPS2CBSettings.CompanyConfigurationDir(account)).FullName
            ' (through 042's lock helper: the configuration of an earlier test may be reloading the file)
            Assert.True(New SelnoTix.Utility.ASIoUtility.FileLockHelper.FileLockHelper().WaitForFileLockAndWrite(Path.Combine(folder, "CorporateSettings.xml"), "<CorporateSettings><SettingsDivision Name=""Features""><Setting Key=""AvoidFIR"" Value=""""/></SettingsDivision></CorporateSettings>"))
            WebServiceFactoryFacade.RegisterTokenService(standIn.Url("TokenService"))
            Config.Initialize(New ConfigurationPrerequisites(New DirectoryInfo(Installation.SharedFolder), standIn.Url("WebConfigurations"), New DirectoryInfo(Path.Combine(folder, "cache"))))
            InstallAircraft()
            Dim dir = Path.Combine(Path.GetTempPath(), "p065", Guid.NewGuid().ToString("N"), "C:")
            Directory.CreateDirectory(dir)
            File.WriteAllLines(Path.Combine(dir, "flt.ini"), lines)
            Common.CurrentItem = Nothing
            frmMain.AutorouteViaList.Clear()
            frmMain.AutorouteNotViaList.Clear()
            Try
                Using installed As New InstalledUserAirports(User()), answers As New Dialogs(drive)
                    Dim main As New frmMain
                    main.Main(Path.GetDirectoryName(dir) & "/C:\flt.ini")
                End Using
            Finally
                Directory.Delete(Path.GetDirectoryName(dir), True)
                Config.ResetUserConfiguration(New User(User().UserNameString, User().Password, New Account(account.ICAO_ID)))
            End Try
        End Sub

        Friend Shared Function Flight(ByVal route As String) As String()
            Return {"ADEP;EDDF", "DEST;EDDM", "FLIGHTLEVEL;350", "STD;202403011000", "ACFT;A320TEST", "ATCROUTE;" & route, "USER;LONanna"}
        End Function

        ' Starts FastRouting on the flight and drives its window, which is closed after the drive (as a
        ' dialog's result: Mono leaves a modal window open that is closed from a timer's tick).
        Friend Shared Sub Run(ByVal standIn As BackEnd, ByVal lines As String(), ByVal drive As Action(Of frmMain))
            Run(standIn, lines, Function(frm)
                           If TypeOf frm IsNot frmMain Then Return False
                           Try
                               drive(CType(frm, frmMain))
                           Finally
                               frm.DialogResult = DialogResult.Cancel
                           End Try
                           Return True
                       End Function)
        End Sub

        ' Clicks the main window's menu item; the answer gets each dialog that it opens (unanswered: OK).
        Friend Shared Sub Open(ByVal main As frmMain, ByVal item As String, Optional ByVal answer As Func(Of Form, Boolean) = Nothing)
            Using New Dialogs(answer)
                main.MainMenuStrip.Items.Cast(Of ToolStripMenuItem)().SelectMany(Function(m) m.DropDownItems.Cast(Of ToolStripItem)()).Single(Function(i) i.Name = item).PerformClick()
            End Using
        End Sub

        Friend Shared Function MainMap(ByVal main As frmMain) As Map.clsMap
            Return CType(GetType(frmMain).GetProperty("MainMap", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(main), Map.clsMap)
        End Function

        Private Shared Function Find(Of T As Control)(ByVal frm As Form, ByVal name As String) As T
            Return FormsTests.Find(Of T)(frm, name)
        End Function

        ' A typed id is looked up in the map's area (its first area, kept as the start made it) and
        ' added to the via list; the via points can also be checked among the route's points.
        <Fact>
        Public Sub ViaPointsFromTheMapAreaAndTheRoute()
            Dim vias As New List(Of String)
            Run(StandIn, Flight("FFM UL975 TABUM MIQ"),
                Sub(main)
                    Open(main, "mnuVia")
                    Using frm = Application.OpenForms.OfType(Of frmAutorouteAddNew)().Single()
                        For Each id In {"aneki", "FFM"}
                            Find(Of TextBox)(frm, "txtNavId").Text = id
                            frm.ResolveNavId()
                            frm.DoAddItem()
                        Next
                        vias.Add(String.Join(" ", frmMain.AutorouteViaList.Select(Function(i) i.Id)))
                    End Using
                    Open(main, "mnuViaFromRoute", Function(frm)
                                                      Dim list = Find(Of CheckedListBox)(frm, "chkRouteItems")
                                                      vias.Add(String.Join(" ", list.Items.Cast(Of String)()))
                                                      list.SetItemChecked(list.Items.IndexOf("TABUM"), True)
                                                      Return False
                                                  End Function)
                    vias.Add(String.Join(" ", frmMain.AutorouteViaList.Select(Function(i) i.Id)))
                End Sub)
            ' The route's points are offered, the via points checked; the checked ones become the list.
            Assert.Equal({"ANEKI FFM", "FFM ANEKI TABUM MIQ EDDM", "FFM ANEKI TABUM"}, vias)
        End Sub

        ' An id that several navaids share (the navigation tests' data set, valid now: FFM at
        ' Frankfurt and in Thailand) is chosen among them; Find and Select makes the chosen one the
        ' selected point.
        <Fact>
        Public Sub FoundNavaidIsChosenAndSelected()
            Dim settings = CType(ASConfiguration.EApplication.GenericInstance.ApplicationSettings, SelnoTix.Domain.Configurations.EDomainSettings)
            If settings IsNot s_NavigationTestsIn Then
                settings.AddNAV2DataSet(New SelnoTix.Domain.Configurations.Entity.Settings.Install_meta_data.ENAVDataSet("2613", Date.Today.AddDays(-3), Date.Today.AddDays(25), Date.Today, "", NavigationTests.Nav2ConnectionString))
                s_NavigationTestsIn = settings
            End If
            Dim rows As List(Of String) = Nothing
            Dim std = "STD;" & Date.Today.AddDays(1).ToString("yyyyMMdd") & "1200"
            Run(StandIn, Flight("NEWROUTE").Select(Function(l) If(l.StartsWith("STD;"), std, l)).ToArray(),
                Sub(main) Open(main, "mnuFindNav", Function(frm)
                                                       If TypeOf frm Is frmFindNAV Then
                                                           Find(Of TextBox)(frm, "txtNAVId").Text = "ffm"
                                                           FormsTests.Click(frm, "btnFindSel")
                                                       Else
                                                           Dim list = Find(Of ListBox)(frm, "ListBox1")
                                                           rows = list.Items.Cast(Of String)().ToList()
                                                           list.SelectedIndex = rows.FindIndex(Function(r) r.Contains("VTBB"))
                                                           FormsTests.Click(frm, "btnOk")
                                                       End If
                                                       Return True
                                                   End Function))
            Assert.Equal(2, rows.Count)
            Assert.Equal("FFM", Common.CurrentItem.Id)
            Assert.Equal(10.5, Common.CurrentItem.Position.Latitude, 3)
        End Sub
        Private Shared s_NavigationTestsIn As Object

        ' The airways through the selected point are offered (ANEKI lies on UL975 only); the chosen
        ' one is drawn on the map, which holds no airways before (no route was given).
        <Fact>
        Public Sub AirwayThroughTheSelectedPointIsDrawn()
            Dim offered As New List(Of String)
            Dim drawn As Integer
            Run(StandIn, Flight("NEWROUTE"),
                Sub(main)
                    Open(main, "mnuFindNav", Function(frm)
                                                 Find(Of TextBox)(frm, "txtNAVId").Text = "ANEKI"
                                                 FormsTests.Click(frm, "btnFindSel")
                                                 Return True
                                             End Function)
                    Dim map = MainMap(main)
                    Dim onAirway = Enumerable.Range(1, 9).Select(Function(i) New clsPosition(49.9 - 0.04 * i, 8.9 + 0.13 * i)).ToList()
                    Dim before = onAirway.Select(Function(p) MapTests.MapTests.Pixel(map, p.Latitude, p.Longitude).ToArgb()).ToList()
                    Open(main, "mnuSelectAirway", Function(frm)
                                                      Dim combo = Find(Of ComboBox)(frm, "cmbAwyId")
                                                      offered.AddRange(combo.Items.Cast(Of SelnoTix.Legacy.NavItems.clsAirWay)().Select(Function(a) a.Id))
                                                      combo.SelectedIndex = 0
                                                      Return False
                                                  End Function)
                    drawn = Enumerable.Range(0, 9).Count(Function(i) MapTests.MapTests.Pixel(map, onAirway(i).Latitude, onAirway(i).Longitude).ToArgb() <> before(i))
                End Sub)
            Assert.Equal({"UL975"}, offered)
            Assert.True(drawn > 4, drawn & " of 9 points between ANEKI and TABUM drawn")
        End Sub

        ' User-defined waypoints and drawing aids, with 120's user items: from the route's last point (Munich), a radial and an arc are kept with the user
        ' graphics and drawn; a waypoint at a radial and distance is drawn, and created as the route's
        ' next point.
        <Fact>
        Public Sub DrawingAidsFromTheRoutesLastPoint()
            Dim added As New List(Of clsUserGraphics)
            Dim created As clsMapItem = Nothing
            Run(StandIn, Flight("FFM UL975 TABUM MIQ"),
                Sub(main)
                    Dim known = DataLists.UserGraphics.Count
                    For Each item In {"mnuDrawRadial", "mnuDrawArc", "mnuDrawUDWP"}
                        Open(main, item, Function(frm)
                                             If item <> "mnuDrawArc" Then Find(Of TextBox)(frm, "txtRadial").Text = "90"
                                             Find(Of TextBox)(frm, "txtDistance").Text = "50"
                                             FormsTests.Click(frm, "btnDraw")
                                             FormsTests.Click(frm, If(item = "mnuDrawUDWP", "btnCreate", "btnCancel"))
                                             Return True
                                         End Function)
                    Next
                    added.AddRange(DataLists.UserGraphics.OfType(Of clsUserGraphics)().Skip(known))
                    created = StartData.RouteObjects.Items.Last()
                End Sub)
            Assert.Equal({"RADIAL", "ARC", "UDWP"}, added.Select(Function(g) g.Type))
            Assert.All(added, Sub(g) Assert.Equal(48.354, g.Position.Latitude, 3))
            Assert.Equal({90.0, 0.0, 90.0}, added.Select(Function(g) g.Radial))
            Assert.Equal(New clsPosition(48.354, 11.786).DistanceCourse(50, 90).Longitude, created.Position.Longitude, 3)
        End Sub

        ' The levels of the cruise table are offered (the start makes the lists), the flight's
        ' checked; the one checked then becomes the flight's level.
        <Fact>
        Public Sub FlightLevelIsChosen()
            Dim offered As New List(Of String)
            Run(StandIn, Flight("FFM UL975 TABUM MIQ"),
                Sub(main) Open(main, "mnuFlightLevel", Function(frm)
                                                           Dim items = Find(Of ListView)(frm, "ListView1").Items.Cast(Of ListViewItem)()
                                                           offered.AddRange(items.Where(Function(i) i.Checked OrElse i.Text = "FL 370").Select(Function(i) i.Text))
                                                           items.Single(Function(i) i.Text = "FL 370").Checked = True
                                                           Return True
                                                       End Function))
            Assert.Equal({"FL 350", "FL 370"}, offered)
            Assert.Equal(370, StartData.FlightLevel)
        End Sub

        ' With the flight's route drawn and no point selected, the auto-route searches from the
        ' departure; the route found is drawn in its place leg by leg: the SID ANEK1A to ANEKI, UL975 back
        ' to FFM, the standard route 1 with its points ANEKI and TABUM to MIQ, and EDDM. Route > Exit hands
        ' that route back in the output folder's ATCOUT.PPS, its airway leg by its airway.
        <Fact>
        Public Sub AutoRouteDrawsItsStandardRouteAndHandsItBack()
            Dim drawn As String = Nothing
            Dim statuses As New List(Of String)
            Dim output = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "p065", Guid.NewGuid().ToString("N"))).FullName
            Try
                Run(StandIn, Flight("FFM UL975 TABUM MIQ").Concat({"OUTPUTDIR;" & output}).ToArray(),
                    Sub(main)
                        AddHandler main.MapAction, AddressOf statuses.Add
                        Open(main, "mnuAutoRoute", Function(frm) True)
                        drawn = String.Join(" ", StartData.RouteObjects.Items.Select(Function(i) i.Id))
                        Open(main, "mnuExit")
                    End Sub)
                Assert.Equal("ANEKI FFM ANEKI TABUM MIQ EDDM", drawn)
                Assert.DoesNotContain(statuses, Function(a) a.StartsWith("Route item not found"))
                Assert.StartsWith("ANEKI UL975 FFM ANEKI TABUM MIQ, 350", File.ReadAllText(Path.Combine(output, "ATCOUT.PPS")))
            Finally
                Directory.Delete(output, True)
            End Try
        End Sub

        ' The routes that the auto-routes of a start found are listed shortest first, each with
        ' its distance, and each once: the same search twice finds one route, a search not via FFM
        ' another (by UL975 to TABUM and the STAR); the chosen one is drawn again.
        <Fact>
        Public Sub FoundRoutesAreListedOnceShortestFirst()
            Dim listed As New List(Of String)
            Dim replaced As New List(Of Boolean)
            Run(StandIn, Flight("FFM UL975 TABUM MIQ"),
                Sub(main)
                    For Each item In {"mnuAutoRoute", "mnuAutoRoute", "mnuNotVia", "mnuAutoRoute", "mnuRoutes"}
                        Dim before = StartData.RouteObjects
                        Open(main, item, Function(frm)
                                             If TypeOf frm Is frmStartAutoRoute Then Return True
                                             Dim list = Find(Of ListBox)(frm, "lstRoutes")
                                             For i = 0 To list.Items.Count - 1
                                                 list.SelectedIndex = i
                                                 listed.Add(list.Items(i).ToString() & " " & Find(Of Label)(frm, "lblDistance").Text)
                                             Next
                                             Return False
                                         End Function)
                        If item = "mnuNotVia" Then
                            Using frm = Application.OpenForms.OfType(Of frmAutorouteAddNew)().Single()
                                Find(Of TextBox)(frm, "txtNavId").Text = "FFM"
                                frm.ResolveNavId()
                                frm.DoAddItem()
                            End Using
                        End If
                        replaced.Add(StartData.RouteObjects IsNot before)
                    Next
                End Sub)
            Assert.Equal({"EDDF, ANEKI, TABUM, EDDM Distance: 163.83", "EDDF, ANEKI, FFM, MIQ, EDDM Distance: 191.66"}, listed)
            Assert.Equal({True, True, False, True, True}, replaced)
        End Sub

        ' A double click on a row of the route's grid shows its point on the map (a cross around
        ' ANEKI); an arrow on the map's edge moves the map that way.
        <Fact>
        Public Sub RouteGridAndArrows()
            Dim crossed As Integer
            Dim moved As Double
            Dim Invoke = Sub(control As Control, name As String, args As EventArgs) GetType(Control).GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(control, {args})
            Run(StandIn, Flight("FFM UL975 TABUM MIQ"),
                Sub(main)
                    Dim map = MainMap(main)
                    Dim aneki = MapData.NewMapPoint(New clsPosition(49.9, 8.9))
                    Dim arms = {New Drawing.Point(CInt(aneki.x), CInt(aneki.y) - 8), New Drawing.Point(CInt(aneki.x), CInt(aneki.y) + 8), New Drawing.Point(CInt(aneki.x) + 8, CInt(aneki.y))}
                    Dim before = arms.Select(Function(p) map.Image.GetPixel(p.X, p.Y).ToArgb()).ToList()
                    Dim grid = Find(Of clsRouteGrid)(main, "RouteGrid")
                    Dim row = grid.GetCellBounds(1, 0)
                    Invoke(grid, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, row.X + 5, row.Y + 5, 0))
                    Invoke(grid, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, row.X + 5, row.Y + 5, 0))
                    crossed = Enumerable.Range(0, arms.Length).Count(Function(i) map.Image.GetPixel(arms(i).X, arms(i).Y).ToArgb() <> before(i))
                    Dim west = MapData.BottomLeftPosition.Longitude
                    Invoke(Find(Of clsArrowIcon)(main, "arwRight"), "OnClick", EventArgs.Empty)
                    moved = MapData.BottomLeftPosition.Longitude - west
                End Sub)
            Assert.True(crossed > 0)
            Assert.True(moved > 0, "moved " & moved)
        End Sub
    End Class
End Namespace
