Imports SelnoTix.Domain.Configurations.Entity.Settings.Install_meta_data
Imports SelnoTix.VB.Tests.SqlServerStandIn

Namespace MapTests
    ' A NAV2 data set on the SQL Server stand-in for the map (120) and the route tester (139):
    ' Frankfurt and Munich, VORs FFM and MIQ, waypoints ANEKI and TABUM on airway UL975
    ' FFM-ANEKI-TABUM-MIQ, the standard route EDDF-EDDM along it, SID ANEK1A and STAR MIQ1A;
    ' valid in March 2024.
    Public Module MapNav2
        ''' <summary>
        ''' Lazy with its default thread-safety runs Create at most once, even when the first reads
        ''' happen at the same time; an exception from Create is cached and thrown again on each
        ''' later read.
        ''' </summary>
        Private ReadOnly s_Nav2 As New Lazy(Of String)(AddressOf Create)

        Public ReadOnly Property ConnectionString As String
            Get
                Return s_Nav2.Value
            End Get
        End Property

        Public Function DataSet() As ENAVDataSet
            ' The first two dates, 22 February and 20 March 2024, equal SystemParameters'
            ' ValidFrom and ValidTo in Create; change both together.
            Return New ENAVDataSet("2403", New Date(2024, 2, 22), New Date(2024, 3, 20), New Date(2024, 2, 1), "", ConnectionString)
        End Function

        Private Function Create() As String
            Dim db = SqlServer.NewDatabase("NAV2", "009_SelnoTixNavigationDatabase/database/NAV2.sql")
            ' Only id, ident, coordinates and FIR vary between points; UIR, ICAO, variation and
            ' frequency are the same for every point, and Name repeats the ident.
            Dim Point = Sub(id As Integer, ident As String, lat As Double, lon As Double, fir As String) SqlServer.Execute(db,
                "INSERT INTO [dbo].[Point] (Id, Latitude, Longitude, FIR, UIR, Identifier, ICAO, MagneticVariation, Frequency, Name) VALUES (@Id, @Lat, @Lon, @FIR, 'EDUU', @Ident, 'ED', '2', '114.2', @Ident)",
                "@Id", id, "@Lat", lat, "@Lon", lon, "@FIR", fir, "@Ident", ident)
            SqlServer.Execute(db, "INSERT INTO SystemParameters (Id, positionfactor, ValidFrom, ValidTo, ProductionToolVersion) VALUES (1, 100, @From, @To, '7.1')",
                              "@From", New Date(2024, 2, 22), "@To", New Date(2024, 3, 20))
            ' These ids are the keys used below: airports use points 1 and 3, runways 2 and 4,
            ' waypoints 10 and 11, and VORs 12 and 13.
            Point(1, "EDDF", 50.033, 8.57, "EDGG") : Point(3, "EDDM", 48.354, 11.786, "EDMM")
            Point(2, "RW25C", 50.04, 8.587, "EDGG") : Point(4, "RW26R", 48.363, 11.818, "EDMM")
            Point(10, "ANEKI", 49.9, 8.9, "EDGG") : Point(11, "TABUM", 49.5, 10.2, "EDMM")
            Point(12, "FFM", 50.054, 8.637, "EDGG") : Point(13, "MIQ", 48.57, 11.6, "EDMM")
            SqlServer.Execute(db, "INSERT INTO Airport (Id, Point, IFR, AirportOfEntry, LongestRunway, AirportType, AirportElevation, IATA) VALUES (1, 1, 1, 1, '130', 0, 364, 'FRA'), (2, 3, 1, 0, '131', 0, 1487, 'MUC')")
            SqlServer.Execute(db, "INSERT INTO Waypoint (Id, Point, WaypointType, UsageType) VALUES (1, 10, 'W', 2), (2, 11, 'W', 2)")
            SqlServer.Execute(db, "INSERT INTO VHFNavaid (Id, Point, VHFType, IsVOR) VALUES (1, 12, 6, 1), (2, 13, 6, 1)")
            SqlServer.Execute(db, "INSERT INTO Airway (Id, Identifier, AreaCode) VALUES (7, 'UL975', 'EUR')")
            ' Segments 21 to 23 chain point ids 12, 10, 11 and 13 in Order 1 to 3, and each
            ' segment's To is the next segment's From.
            SqlServer.Execute(db, "INSERT INTO AirwaySegment (Id, Airway, [From], [To], Direction, Level, MaxFlightLevel, MinFlightLevel, MinFlightLevelReverse, RouteType, CruiseTable, [Order]) VALUES " &
                "(21, 7, 12, 10, 0, 2, 'FL460', 'FL100', 'FL100', 0, 'EE', 1), (22, 7, 10, 11, 0, 2, 'FL460', 'FL100', 'FL100', 0, 'EE', 2), (23, 7, 11, 13, 0, 2, 'FL460', 'FL100', 'FL100', 0, 'EE', 3)")
            SqlServer.Execute(db, "INSERT INTO Runway (Id, Airport, Point, Bearing, Length) VALUES (1, 1, 2, 249.5, 13123), (2, 2, 4, 263.0, 13123)")
            SqlServer.Execute(db, "INSERT INTO SRS (Id, From_pkt, To_pkt, From_FL, To_FL, SRS_route, Type, First_ptid, FirstPoint_Id, Last_ptid, LastPoint_Id, Weekend) " &
                "VALUES (1, 'EDDF', 'EDDM', '100', '460', 'FFM UL975 MIQ', 'APTAPT', 'FFM', 12, 'MIQ', 13, 0)")
            ' The route items list the same four point ids as the airway, numbered 1 to 4, from
            ' the SRS row's first point 12 to its last point 13.
            SqlServer.Execute(db, "INSERT INTO SRS_RouteItems (Id, SRSId, Number, PointId) VALUES (1, 1, 1, 12), (2, 1, 2, 10), (3, 1, 3, 11), (4, 1, 4, 13)")
            ' SimpleDeparture is 2 and SimpleArrival 3 (ESIDSTAR.SIDSTARType).
            SqlServer.Execute(db, "INSERT INTO SIDSTAR (Id, Airport, Identifier, Arinc424Identifier, Type) VALUES (1, 1, 'ANEK1A', 'ANEK1A', 2), (2, 2, 'MIQ1A', 'MIQ1A', 3)")
            SqlServer.Execute(db, "INSERT INTO SIDSTARPart (Id, Identifier, Type, TransitionType, ByATC, JetProp) VALUES (1, 'ANEK1A', 0, 5, 0, 0), (2, 'MIQ1A', 1, 4, 1, 0)")
            SqlServer.Execute(db, "INSERT INTO SIDSTARComposite (Id, SIDSTAR, SIDSTARPart) VALUES (1, 1, 1), (2, 2, 2)")
            SqlServer.Execute(db, "INSERT INTO SIDSTARPoint (Id, Point, DescCode) VALUES (1, 2, 'G'), (2, 12, 'V'), (3, 10, 'E'), (4, 11, 'E'), (5, 13, 'V')")
            ' The SID part runs through SIDSTARPoints 1 to 3 (RW25C, FFM, ANEKI), and the STAR
            ' part through 4 and 5 (TABUM, MIQ).
            SqlServer.Execute(db, "INSERT INTO SIDSTARPartPathComposite (Id, SIDSTARPart, SIDSTARPoint, [Order]) VALUES (1, 1, 1, 1), (2, 1, 2, 2), (3, 1, 3, 3), (4, 2, 4, 1), (5, 2, 5, 2)")
            SqlServer.Execute(db, "INSERT INTO SIDSTARPartRunwayComposite (Id, SIDSTARPart, Runway) VALUES (1, 1, 1), (2, 2, 2)")
            ' AddFir is called before the string is returned, so what it adds is in place before
            ' any caller uses the database.
            MapTests.AddFir(SqlServer.ConnectionString(db))
            Return SqlServer.ConnectionString(db)
        End Function
    End Module
End Namespace
