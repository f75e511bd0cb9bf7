Imports System.Windows.Forms
Imports AutorouteClasses
Imports FastRouting
Imports PPSData.FastroutingData

Imports SelnoTix.Legacy.Navigation
Imports SelnoTix.Legacy.NavItems

Namespace FastRoutingTests
    ' FastRouting's dialogs as the main form opens them, shown (not modal) on the display of the
    ' tests; their controls are reached by name.
    Public Class FormsTests
        Friend Shared Function Find(Of T As Control)(ByVal frm As Form, ByVal name As String) As T
            Return DirectCast(frm.Controls.Find(name, True).Single(), T)
        End Function

        Friend Shared Sub Click(ByVal frm As Form, ByVal name As String)
            Find(Of Button)(frm, name).PerformClick()
            Application.DoEvents()
        End Sub

        ' A found route listed segment by segment with the distance flown so far (the first also as
        ' the leg from departure).
        <Fact>
        Public Sub RouteDialogListsTheSegments()
            ValneMexTests.Display.Ensure()
            Dim segments As New List(Of clsAutoRouteSegment) From {
                New clsAutoRouteSegment With {.Id = "AAA UL9 BBB", .StartPos = New clsPosition(50, 9), .Dist = 60},
                New clsAutoRouteSegment With {.Id = "BBB UL9 CCC", .StartPos = New clsPosition(51, 9), .Dist = 60}}
            Dim route As New clsRoute(New clsAPT(New clsPosition(50, 8), "EDDF"), "", segments, New clsAPT(New clsPosition(52, 13), "EDDB"), 120, New List(Of clsAutoRouteSegment), False, "")
            Using frm As New frmRoute With {.Route = route}
                frm.Show()
                Dim rows = Find(Of ListBox)(frm, "ListBox1").Items.Cast(Of String).ToList()
                Assert.Equal(3, rows.Count)
                Dim legFromDep = New clsPosition(50, 8).GCDistanceTo(New clsPosition(50, 9))
                Assert.StartsWith(segments(0).Id & " (60 - Accum: " & legFromDep, rows(0))
                Assert.StartsWith(segments(1).Id & " (60 - Accum: " & (legFromDep + 120), rows(2))
            End Using
        End Sub

        ' A user waypoint's position from degrees, minutes and seconds (west as the E/W choice), and a
        ' given position shown rounded to the minute.
        <Fact>
        Public Sub UserWaypointDialogMakesThePosition()
            ValneMexTests.Display.Ensure()
            Using frm As New frmCreateUserDefinedWaypoint With {.Pos = New clsPosition(51.5 + 40 / 3600, -(0.25 + 10 / 3600))}
                frm.Show()
                Assert.Equal("51", Find(Of TextBox)(frm, "LatDeg").Text)
                Assert.Equal("31", Find(Of TextBox)(frm, "LatMin").Text)
                Assert.Equal("00", Find(Of TextBox)(frm, "LatSec").Text)
                Assert.Equal("W", Find(Of ComboBox)(frm, "cmbEW").Text)
                Find(Of TextBox)(frm, "txtIdent").Text = "UWP1"
                Find(Of TextBox)(frm, "txtIcao").Text = "LS"
                Find(Of TextBox)(frm, "LatDeg").Text = "47"
                Find(Of TextBox)(frm, "LatMin").Text = "30"
                Find(Of TextBox)(frm, "LonDeg").Text = "008"
                Find(Of TextBox)(frm, "LonMin").Text = "15"
                Click(frm, "btnOK")
                Assert.Equal(47.5, frm.Pos.Latitude, 4)
                Assert.Equal(-8.25, frm.Pos.Longitude, 4)
                ' Zero degrees west is still west.
                Find(Of TextBox)(frm, "LonDeg").Text = "000"
                Click(frm, "btnOK")
                Assert.Equal(-0.25, frm.Pos.Longitude, 4)
                ' Negative minutes are out of range: the position stays as it was.
                Find(Of TextBox)(frm, "LatMin").Text = "-30"
                Click(frm, "btnOK")
                Assert.Equal(47.5, frm.Pos.Latitude, 4)
            End Using
        End Sub

        ' Routes of the same distance are all listed.
        <Fact>
        Public Sub RoutesOfEqualDistanceAreAllListed()
            ValneMexTests.Display.Ensure()
            Dim segments As New List(Of clsAutoRouteSegment) From {New clsAutoRouteSegment With {.Id = "AAA UL9 BBB", .StartPos = New clsPosition(50, 9), .Dist = 60}}
            Dim route As New clsRoute(New clsAPT(New clsPosition(50, 8), "EDDF"), "", segments, New clsAPT(New clsPosition(52, 13), "EDDB"), 120, New List(Of clsAutoRouteSegment), False, "")
            Dim other As New clsRoute(New clsAPT(New clsPosition(50, 8), "EDDF"), "", segments, New clsAPT(New clsPosition(52, 13), "EDDB"), 120, New List(Of clsAutoRouteSegment), False, "")
            Using frm As New frmRoutes With {.Routes = New List(Of clsRoute) From {route, other}}
                frm.Show()
                Assert.Equal(2, Find(Of ListBox)(frm, "lstRoutes").Items.Count)
            End Using
        End Sub

        ' The restricted-area types to draw, one letter each, from the check boxes.
        <Fact>
        Public Sub RestrictedAreaTypesDialogSetsTheLetters()
            ValneMexTests.Display.Ensure()
            If Map.ViewHandler.CurrentView Is Nothing Then Map.ViewHandler.CurrentView = New PPSData.clsView
            Map.ViewHandler.DrawRestrAreaTypes = "DP"
            Using frm As New frmShowRestrAreaTypes
                frm.Show()
                Assert.True(Find(Of CheckBox)(frm, "chkDanger").Checked)
                Assert.False(Find(Of CheckBox)(frm, "chkRestricted").Checked)
                Find(Of CheckBox)(frm, "chkDanger").Checked = False
                Find(Of CheckBox)(frm, "chkRestricted").Checked = True
                Click(frm, "btnOK")
            End Using
            Assert.Equal("PR", Map.ViewHandler.DrawRestrAreaTypes)
        End Sub

        ' The logged actions listed, and cleared from the list and the main form.
        <Fact>
        Public Sub ActionsDialogClearsTheLog()
            ValneMexTests.Display.Ensure()
            clsMain.MainForm = New frmMain
            Using frm As New frmShowActions
                Dim list = Find(Of ListBox)(frm, "lstActions")
                list.DataSource = New List(Of String) From {"Loading Basic Data", "Startup info loaded."}
                frm.Show()
                Assert.Equal(2, list.Items.Count)
                Dim clear = DirectCast(frm.GetType().GetProperty("MenuItem4", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(frm), MenuItem)
                clear.PerformClick()
                Assert.Null(list.DataSource)
                Assert.Empty(list.Items)
            End Using
        End Sub

        ' The selected actions copied to the clipboard, one a line; a double-clicked action
        ' (the first selected) shown in full in the text window. (Printing needs a printer, which this machine has not.)
        <Fact>
        Public Sub ActionsDialogCopiesAndShowsTheActions()
            ValneMexTests.Display.Ensure()
            clsMain.MainForm = New frmMain
            Using frm As New frmShowActions
                Dim list = Find(Of ListBox)(frm, "lstActions")
                list.DataSource = New List(Of String) From {"Loading Basic Data", "Startup info loaded.", "Drawing SIDs"}
                frm.Show()
                list.ClearSelected()
                list.SetSelected(1, True)
                list.SetSelected(2, True)
                Dim copy = DirectCast(frm.GetType().GetProperty("MenuEditCopy", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(frm), MenuItem)
                copy.PerformClick()
                Assert.Equal("Startup info loaded." & vbCrLf & "Drawing SIDs" & vbCrLf, Clipboard.GetText())
                Dim shown As String = Nothing
                Using answers As New SuitePrograms.Dialogs(Function(dialog)
                                                               shown = Find(Of TextBox)(dialog, "TextBox1").Text
                                                               Return False
                                                           End Function)
                    list.GetType().GetMethod("OnDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(list, {EventArgs.Empty})
                End Using
                Assert.Equal("Startup info loaded.", shown)
            End Using
        End Sub

        ' The XML navigator visits every node of a path at any depth; the program's manager factory.
        <Fact>
        Public Sub XmlNavigatorIteratesThePath()
            Dim nav As New clsXMLNavigator(New StringReader("<Routes><Route><Leg>DVR</Leg><Leg>KONAN</Leg></Route><Route><Leg>SNU</Leg></Route></Routes>"))
            Dim legs As New List(Of String)
            Dim found = nav.FindFirst("Route/Leg")
            While found
                legs.Add(nav.Name() & "=" & nav.Value())
                found = nav.FindNext()
            End While
            Assert.Equal({"Leg=DVR", "Leg=KONAN", "Leg=SNU"}, legs)
            Assert.False(nav.FindFirst("Route/Alt"))
            Assert.IsType(Of FastRoutingManagerFactory)(FastRoutingManagerFactory.Instance)
        End Sub
    End Class
End Namespace
