' Builds a small navigation database and runs the airway and navaid dialogs against it. CreateNav2
' inserts the points first, then the airports, waypoints, VOR navaids, airways and segments that
' refer to those point ids. Its connection string is kept in a shared Lazy, so the database is
' built once and other test classes can reuse it through Nav2ConnectionString. Each test calls
' UseNav2 before opening a form, because the forms read StartData.NAVDataSet. The validity window
' of three days back to 25 days ahead is repeated in the system parameters and in the data set,
' and the two must stay in step.
Imports System.Windows.Forms
Imports FastRouting
Imports PPSData.FastroutingData
Imports SelnoTix.Domain.Configurations.Entity.Settings.Install_meta_data
Imports SelnoTix.VB.Tests.SqlServerStandIn

Namespace FastRoutingTests
    ' The airway and navaid dialogs on a small NAV2 data set: Frankfurt and Munich, VOR FFM twice (Frankfurt and far away),
    ' waypoints ANEKI and TABUM, VOR MIQ; airway UL975 FFM-ANEKI-TABUM-MIQ and T161 ANEKI-TABUM.
    Public Class NavigationTests
        ''' <summary>
        ''' The default Lazy constructor is thread-safe, so tests running in parallel still create
        ''' the database only once.
        ''' </summary>
        Private Shared ReadOnly s_Nav2 As New Lazy(Of String)(AddressOf CreateNav2)

        Private Shared Function CreateNav2() As String
            Dim db = SqlServer.NewDatabase("NAV2", "009_SelnoTixNavigationDatabase/database/NAV2.sql")
            ' Each point gets its identifier as its name and the same UIR and ICAO values, so two
            ' rows may share an identifier.
            Dim Point = Sub(id As Integer, ident As String, lat As Double, lon As Double, fir As String) SqlServer.Execute(db,
                "INSERT INTO [dbo].[Point] (Id, Latitude, Longitude, FIR, UIR, Identifier, ICAO, MagneticVariation, Frequency, Name) VALUES (@Id, @Lat, @Lon, @FIR, 'EDUU', @Ident, 'ED', '2', '114.2', @Ident)",
                "@Id", id, "@Lat", lat, "@Lon", lon, "@FIR", fir, "@Ident", ident)
            SqlServer.Execute(db, "INSERT INTO SystemParameters (Id, positionfactor, ValidFrom, ValidTo, ProductionToolVersion) VALUES (1, 100, @From, @To, '7.1')",
                              "@From", Date.Today.AddDays(-3), "@To", Date.Today.AddDays(25))
            Point(1, "EDDF", 50.033, 8.57, "EDGG") : Point(3, "EDDM", 48.354, 11.786, "EDMM")
            Point(10, "ANEKI", 49.9, 8.9, "EDGG") : Point(11, "TABUM", 49.5, 10.2, "EDMM")
            ' FFM is inserted twice, as id 12 near Frankfurt and id 14 in VTBB, so the navaid
            ' choice has two rows to list.
            Point(12, "FFM", 50.054, 8.637, "EDGG") : Point(13, "MIQ", 48.57, 11.6, "EDMM") : Point(14, "FFM", 10.5, 100.2, "VTBB")
            SqlServer.Execute(db, "INSERT INTO Airport (Id, Point, IFR, AirportOfEntry, LongestRunway, AirportType, AirportElevation, IATA) VALUES (1, 1, 1, 1, '130', 0, 364, 'FRA'), (2, 3, 1, 0, '131', 0, 1487, 'MUC')")
            SqlServer.Execute(db, "INSERT INTO Waypoint (Id, Point, WaypointType, UsageType) VALUES (1, 10, 'W', 2), (2, 11, 'W', 2)")
            SqlServer.Execute(db, "INSERT INTO VHFNavaid (Id, Point, VHFType, IsVOR) VALUES (1, 12, 6, 1), (2, 13, 6, 1), (3, 14, 6, 1)")
            SqlServer.Execute(db, "INSERT INTO Airway (Id, Identifier, AreaCode) VALUES (7, 'UL975', 'EUR'), (8, 'T161', 'EUR')")
            ' UL975 chains points 12→10→11→13 by Order 1 to 3, and T161 has a single segment
            ' 10→11, so ANEKI and TABUM lie on both airways.
            SqlServer.Execute(db, "INSERT INTO AirwaySegment (Id, Airway, [From], [To], Direction, Level, MaxFlightLevel, MinFlightLevel, MinFlightLevelReverse, RouteType, CruiseTable, [Order]) VALUES " &
                "(21, 7, 12, 10, 0, 2, 'FL460', 'FL100', 'FL100', 0, 'EE', 1), (22, 7, 10, 11, 0, 2, 'FL460', 'FL100', 'FL100', 0, 'EE', 2), (23, 7, 11, 13, 0, 2, 'FL460', 'FL100', 'FL100', 0, 'EE', 3), " &
                "(24, 8, 10, 11, 1, 1, 'FL240', 'FL070', 'FL080', 0, 'EE', 1)")
            Return SqlServer.ConnectionString(db)
        End Function

        Friend Shared ReadOnly Property Nav2ConnectionString As String
            Get
                Return s_Nav2.Value
            End Get
        End Property

        Private Shared Sub UseNav2()
            ValneMexTests.Display.Ensure()
            ' The dates match the SystemParameters validity written by CreateNav2.
            StartData.NAVDataSet = New ENAVDataSet("2612", Date.Today.AddDays(-3), Date.Today.AddDays(25), Date.Today, "", s_Nav2.Value)
        End Sub

        ' A waypoint id resolves to its one point (0 when unknown), two points' airways give the
        ' common ones; all navaids of an id are listed for the choice.
        <Fact>
        Public Sub CommonAirwayAndNavaidChoice()
            UseNav2()
            Using frm As New frmCommonAwy
                frm.Show()
                ' An unknown identifier gives 0 rather than an error.
                Assert.Equal(0, frm.FindWaypointNumber("NONE"))
                FormsTests.Find(Of TextBox)(frm, "txtWayp1").Text = "ANEKI"
                ' The number boxes hold the point ids found by FindWaypointNumber; FindAwy must
                ' run before FindCommonAwy, which intersects their airways.
                FormsTests.Find(Of TextBox)(frm, "txtWayp1Number").Text = frm.FindWaypointNumber("ANEKI").ToString
                FormsTests.Find(Of TextBox)(frm, "txtWayp2").Text = "TABUM"
                FormsTests.Find(Of TextBox)(frm, "txtWayp2Number").Text = frm.FindWaypointNumber("TABUM").ToString
                frm.FindAwy()
                frm.FindCommonAwy()
                Assert.Equal("/UL975/T161/", FormsTests.Find(Of TextBox)(frm, "txtCommonAwy").Text)
            End Using
            ' PtId is set before SetNAVCycle and Show, so the list is filled when the form shows.
            Using frm As New frmSelectNav With {.PtId = "FFM"}
                frm.SetNAVCycle(StartData.NAVDataSet)
                frm.Show()
                Dim rows = FormsTests.Find(Of ListBox)(frm, "ListBox1").Items.Cast(Of String).ToList()
                Assert.Equal(2, rows.Count)
                Assert.All(rows, Sub(r) Assert.StartsWith("FFM ", r))
                Assert.Contains(rows, Function(r) r.Contains("VTBB"))
            End Using
        End Sub

        ' The airways of the data set in the combo; the chosen one's segments with their points,
        ' FIRs and levels.
        <Fact>
        Public Sub AirwayInfoListsTheSegments()
            UseNav2()
            Using frm As New frmAirwayInfo
                frm.Show()
                Dim combo = FormsTests.Find(Of ComboBox)(frm, "cmbAwyId")
                ' The expected order puts T161 first, so index 1 below selects UL975.
                Assert.Equal({"T161", "UL975"}, combo.Items.Cast(Of Object).Select(Function(i) i.ToString))
                combo.SelectedIndex = 1
                ' Lets pending messages run so the grid is filled from the new selection before it
                ' is read.
                Application.DoEvents()
                Dim grid = FormsTests.Find(Of DataGridView)(frm, "AirwayDataGridView")
                ' Leaves out the grid's placeholder row for new entries.
                Dim rows = grid.Rows.Cast(Of DataGridViewRow).Where(Function(r) Not r.IsNewRow).ToList()
                ' Column 1 holds each segment's start point in Order 1 to 3, so MIQ, which is only
                ' an end point, does not appear.
                Assert.Equal({"FFM", "ANEKI", "TABUM"}, rows.Select(Function(r) CStr(r.Cells(1).Value)))
                Assert.Equal({"UL975", "UL975", "UL975"}, rows.Select(Function(r) CStr(r.Cells(0).Value)))
            End Using
        End Sub
    End Class
End Namespace
