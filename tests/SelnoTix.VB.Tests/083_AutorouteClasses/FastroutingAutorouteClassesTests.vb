' Tests the autoroute classes through several paths: the start request and its calculator choice,
' great-circle and wind-corrected leg distances, clsRoute editing, its data set export and
' cruise-table check, and fixed enum values. Seg builds a leg whose planned and ATC levels are the
' same. StartData builds an EDDF to EDDB request at speed 451.5. The wind test reads DMI files
' from a temp folder that it fills partway through. RouteAsDataSetAndCruiseTables writes to the
' shared PPSData route lists and clears them first, so earlier contents do not matter.
Imports AutorouteClasses
Imports SelnoTix.Legacy.Navigation
Imports SelnoTix.Legacy.NavItems

Namespace FastroutingAutorouteClasses
    Public Class FastroutingAutorouteClassesTests
        ''' <summary>
        ''' StartId/StartPos hold the leg's first point and SlutId/SlutPos its last. The fl value,
        ''' 350 unless given, goes into both Flightlevel and ATCFlightlevel.
        ''' </summary>
        Private Shared Function Seg(ByVal fromId As String, ByVal fromPos As clsPosition, ByVal toId As String, ByVal toPos As clsPosition,
                                    ByVal type As ASType, ByVal awy As String, Optional ByVal fl As Integer = 350) As clsAutoRouteSegment
            Return New clsAutoRouteSegment With {.StartId = fromId, .StartPos = fromPos, .SlutId = toId, .SlutPos = toPos, .Type = type,
                                                 .Airway = awy, .Flightlevel = fl, .ATCFlightlevel = fl}
        End Function

        Private Shared Function StartData(ByVal method As AutorouteCalcMethod) As clsAutorouteStartData
            ' The flags False, True come back in RequestKeepsAirportsAndOptions with both
            ' UseNATTracks and ForceUsingOTS true.
            Return New clsAutorouteStartData("Data Source=127.0.0.1", New clsAPT(New clsPosition(50, 8), "EDDF"),
                                             New clsAPT(New clsPosition(52, 13), "EDDB"), method, 451.5, False, True)
        End Function

        ' The request keeps airports and options; loading NAT tracks also forces the tracks.
        <Fact>
        Public Sub RequestKeepsAirportsAndOptions()
            Dim data = StartData(AutorouteCalcMethod.Distance)
            Assert.Equal("Data Source=127.0.0.1", data.NavDatabaseConnectionString)
            ' The speed 451.5 is kept as the whole number 452.
            Assert.Equal(452, data.Speed)
            Assert.True(data.UseNATTracks)
            Assert.True(data.ForceUsingOTS)
            Assert.Equal("EDDB", data.DEST.Id)
        End Sub

        ' Distance gives the great-circle calculator (the wind one, on the installation's met folder, below).
        <Fact>
        Public Sub CalcMethodPicksTheCalculator()
            Assert.IsType(Of GCDistanceCalculator)(StartData(AutorouteCalcMethod.Distance).GetDistanceCalculator())
        End Sub

        ' Great-circle distance; a segment missing an end keeps its distance.
        <Fact>
        Public Sub GreatCircleDistance()
            ' Both points lie on meridian 8, one degree of latitude apart, and one degree of arc
            ' is 60 nautical miles.
            Dim s = Seg("AAA", New clsPosition(50, 8), "BBB", New clsPosition(51, 8), ASType.Airway, "UL1")
            Dim open = Seg("AAA", New clsPosition(50, 8), "CCC", Nothing, ASType.DCT, "")
            ' The leg has no end position, so the calculator cannot measure it, and the preset 7
            ' must survive.
            open.Dist = 7
            Call New GCDistanceCalculator().CalcDist(New Dictionary(Of String, clsAutoRouteSegment) From {{"a", s}, {"b", open}})
            Assert.Equal(60.0, s.Dist, 0)
            Assert.Equal(7.0, open.Dist)
        End Sub

        ' The wind distance from the DMI files; without a file NAT legs keep theirs, others fall back to GC.
        <Fact>
        Public Sub WindCorrectedDistance()
            ' A fresh, empty folder, so the first pass finds no DMI file.
            Dim dir = Path.Combine(Path.GetTempPath(), "p083", Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(dir)
            Dim data = StartData(AutorouteCalcMethod.CALVELIA)
            data.STD = New DateTime(2024, 5, 20, 12, 0, 0)
            data.Flightlevel = 300
            Dim awy = Seg("AAA", New clsPosition(50, 8), "BBB", New clsPosition(51, 8), ASType.Airway, "UL1")
            Dim nat = Seg("BBB", New clsPosition(51, 8), "CCC", New clsPosition(52, 8), ASType.NAT, "")
            Dim calc As New CALVELIADistanceCalculator(data, dir)
            calc.CalcDist(New Dictionary(Of String, clsAutoRouteSegment) From {{"a", awy}, {"n", nat}})
            ' Without a file, the airway leg falls back to its 60 nm great-circle distance, while
            ' the NAT leg keeps its unset distance of 0.
            Assert.Equal(60.0, awy.Dist, 0)
            Assert.Equal(0.0, nat.Dist)
            ' Two files are written for the STD and for six hours later.
            DmiTestFile.Write(Path.Combine(dir, DmiTestFile.FileName(data.STD)), 0, 10, -40)
            DmiTestFile.Write(Path.Combine(dir, DmiTestFile.FileName(data.STD.AddHours(6))), 0, 10, -40)
            ' The calculator is rebuilt over the same folder once the files exist.
            calc = New CALVELIADistanceCalculator(data, dir)
            calc.CalcDist(awy)
            ' With the files present, the same 60 nm leg comes out longer than its great-circle
            ' distance.
            Assert.True(awy.Dist > 61)
            ' With these files, level 330 gives 340.
            Assert.Equal(340, calc.GetESADFL(330))
        End Sub

        ' A route adds, finds, reverses and removes its legs and measures to the destination.
        <Fact>
        Public Sub RouteEditing()
            ' The destination EDDH lies at 53, 8, one degree north of the route's last point.
            Dim route As New clsRoute(New clsAPT(New clsPosition(50, 8), "EDDF"), New List(Of clsAutoRouteSegment), New clsAPT(New clsPosition(53, 8), "EDDH"))
            Dim a = Seg("AAA", New clsPosition(50, 8), "BBB", New clsPosition(51, 8), ASType.Airway, "UL1")
            Dim b = Seg("BBB", New clsPosition(51, 8), "CCC", New clsPosition(52, 8), ASType.Airway, "UL1")
            a.Dist = 60 : b.Dist = 60
            route.AddSegment(a)
            ' This leg starts and ends at CCC, and Count stays 2 afterwards, so it is not kept.
            route.AddSegment(Seg("CCC", Nothing, "CCC", Nothing, ASType.DCT, ""))
            route.AddSegment(b)
            Assert.Equal(2, route.Count())
            Assert.Equal(120.0, route.RouteDistance)
            Assert.Equal(1, route.IndexOf(b))
            ' The 60 nm is the one-degree gap from CCC at 52, 8 to EDDH at 53, 8.
            Assert.Equal(60.0, route.DistanceToDest(), 0)
            ' RemoveLast drops b, leaving only a and its 60 nm.
            route.RemoveLast()
            Assert.Equal(60.0, route.RouteDistance)
            Assert.Same(a, route.GetLastSegment())
            Assert.True(route.Contains(a))
        End Sub

        ' The route as rows of airway and point; one airway joins its points, a level change follows
        ' the cruise table of the next point.
        <Fact>
        Public Sub RouteAsDataSetAndCruiseTables()
            Dim route As New clsRoute(New clsAPT(New clsPosition(50, 8), "EDDF"), New List(Of clsAutoRouteSegment), Nothing)
            ' The SRS leg, given airway "0", appears in the Awy column as "SRS".
            route.AddSegment(Seg("AAA", New clsPosition(50, 8), "BBB", New clsPosition(51, 8), ASType.SRS, "0"))
            route.AddSegment(Seg("BBB", New clsPosition(51, 8), "CCC", New clsPosition(52, 8), ASType.DCT, ""))
            route.AddSegment(Seg("CCC", New clsPosition(52, 8), "DDD", New clsPosition(53, 8), ASType.DCT, ""))
            ' Three legs give two rows: one for the SRS leg and one for the two DCT legs, which
            ' end at DDD.
            Dim rows = route.ToDataSet(route).Tables(0).Rows
            Assert.Equal(2, rows.Count)
            Assert.Equal("SRS", rows(0)("Awy"))
            Assert.Equal("DDD", rows(1)("Point"))

            PPSData.FastroutingData.RouteData.CruiseTableList.Clear()
            ' Table entries hold point ids between slashes. AAA is in "A", and BBB and CCC are in
            ' "R".
            PPSData.FastroutingData.RouteData.CruiseTableList.Add("A", New List(Of String) From {"/AAA/"})
            PPSData.FastroutingData.RouteData.CruiseTableList.Add("R", New List(Of String) From {"/BBB/", "/CCC/"})
            PPSData.FastroutingData.RouteData.FLListRVSM.Clear()
            PPSData.FastroutingData.RouteData.FLListRVSM.AddRange({330, 340, 350, 360, 370})
            ' 345 is not in the RVSM list set just above.
            route.GetSegment(0).Flightlevel = 345 : route.GetSegment(0).ATCFlightlevel = 345
            ' Leg 1 starts at BBB, so it gets table "R". Its level becomes 350, the list entry
            ' just above the previous leg's 345.
            route.CheckCruiseTables()
            Assert.Equal({"R"}, route.GetSegment(1).CruiseTables)
            Assert.Equal(350, route.GetSegment(1).Flightlevel)
        End Sub

        ' The enum values the settings and graph use.
        <Fact>
        Public Sub EnumValues()
            Assert.Equal(6, CInt(ASType.PACOTS))
            Assert.Equal(1, CInt(AutorouteCalcMethod.Distance))
            Assert.Equal(2, CInt(AutorouteItemType.UserDefinedWaypoint))
            Assert.Equal(3, CInt(NodeType.Force))
        End Sub
    End Class
End Namespace
