' Tests the legacy autoroute types by building small inputs and checking what comes back. The
' helpers Pt and StartData build points and an EDDF-to-EDDB start set with a chosen calculation
' method, and most tests start from them. DistanceCalculator picks a calculator from the start
' data, and that calculator fills in the Dist of each segment. The CALVELIA test depends on its
' order of steps: it first checks the great-circle fallback, then writes met files into a fresh
' temp folder and takes a new calculator. The settings test writes to the current user's VB
' settings store, so its keys outlive the run.
Imports SelnoTix.Legacy.AutorouteClasses
Imports SelnoTix.Legacy.Navigation
Imports SelnoTix.Legacy.NavItems
Imports SelnoTix.NavigationDatabase.Entity
Imports SelnoTix.NavigationDatabase.Interfaces

Namespace LegacyAutorouteClasses
    Public Class AutorouteClassesTests
        ''' <summary>
        ''' The ident is passed in two argument positions and the other values are fixed, so points
        ''' differ only in id, ident and position.
        ''' </summary>
        Friend Shared Function Pt(ByVal id As Integer, ByVal ident As String, ByVal lat As Double, ByVal lon As Double) As IPoint
            Return New EPoint(id, lat, lon, "EDGG", "EDUU", ident, "ED", "", "", ident)
        End Function

        ''' <summary>
        ''' The 450.5 passed as speed reads back as 450 in the first test, so the speed is kept as a
        ''' whole number.
        ''' </summary>
        Private Shared Function StartData(ByVal method As AutorouteCalcMethod) As clsAutorouteStartData
            Return New clsAutorouteStartData("Data Source=127.0.0.1", New clsAPT(New clsPosition(50, 8), "EDDF"),
                                             New clsAPT(New clsPosition(52, 13), "EDDB"), method, 450.5, True, False)
        End Function

        ' The start data keep the airports and options; the map box is the ADEP-DEST rectangle until a
        ' complete corner pair replaces it.
        <Fact>
        Public Sub StartDataBuildTheMapBox()
            Dim data = StartData(AutorouteCalcMethod.Distance)
            Assert.Equal("Data Source=127.0.0.1", data.NavDatabaseConnectionString)
            Assert.Equal(450, data.Speed)
            Assert.True(data.UseWeekendRoutes)
            Assert.False(data.UseNATTracks)
            Assert.Empty(data.ViaList)
            ' Top is 52, the larger of the EDDF and EDDB latitudes (50 and 52).
            Assert.Equal(52.0, data.MapBoundingBox.Top, 4)
            ' With only one corner set, the box stays the airport rectangle.
            data.BottomLeftPosition = New clsPosition(40, 0)
            Assert.Equal(52.0, data.MapBoundingBox.Top, 4)
            data.TopRightPosition = New clsPosition(60, 20)
            Assert.Equal(60.0, data.MapBoundingBox.Top, 4)
            ' Setting Nothing still reads back an empty list, so callers need no null check.
            data.SRSList = Nothing
            Assert.Empty(data.SRSList)
        End Sub

        ' CALVELIA gives the wind calculator, anything else great circle.
        <Fact>
        Public Sub CalcMethodPicksTheCalculator()
            Assert.IsType(Of GCDistanceCalculator)(DistanceCalculator.GetDistanceCalculator(StartData(AutorouteCalcMethod.Distance)))
            ' Nothing for the start data also gives great circle.
            Assert.IsType(Of GCDistanceCalculator)(DistanceCalculator.GetDistanceCalculator(Nothing))
            Dim calvelia = StartData(AutorouteCalcMethod.CALVELIA)
            ' The CALVELIA calculator is given a met folder before it is requested.
            calvelia.MetDirectoryPath = Path.GetTempPath()
            Assert.IsType(Of CALVELIADistanceCalculator)(DistanceCalculator.GetDistanceCalculator(calvelia))
        End Sub

        ' Great-circle distances; NAT and SRS segments are left alone unless all are allowed.
        <Fact>
        Public Sub GreatCircleDistances()
            Dim awy As New clsAutoRouteSegment(Pt(1, "AAA", 50, 8), Pt(2, "BBB", 51, 8), AutorouteCalcMethod.Distance, 350, 350, ASType.Airway)
            Dim nat As New clsAutoRouteSegment(Pt(2, "BBB", 51, 8), Pt(3, "CCC", 52, 8), AutorouteCalcMethod.Distance, 350, 350, ASType.NAT)
            Dim calc As New GCDistanceCalculator()
            calc.CalcDist(New Dictionary(Of String, clsAutoRouteSegment) From {{awy.Id, awy}, {nat.Id, nat}})
            ' From 50N to 51N on the same meridian is one degree of latitude, about 60 NM, checked
            ' to 0 decimals.
            Assert.Equal(60.0, awy.Dist, 0)
            Assert.Equal(0.0, nat.Dist)
            ' The True argument makes the calculator fill in the NAT segment as well.
            calc.CalcDist(nat, True)
            Assert.Equal(60.0, nat.Dist, 0)
        End Sub

        ' Wind-corrected distance from the met files; a head wind makes the leg longer, no file falls
        ' back to the great-circle distance; the wind time and ESAD levels.
        <Fact>
        Public Sub CalveliaDistances()
            Dim dir = Path.Combine(Path.GetTempPath(), "p097", Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(dir)
            Dim data = StartData(AutorouteCalcMethod.CALVELIA)
            data.STD = New DateTime(2024, 5, 20, 12, 0, 0)
            data.MetDirectoryPath = dir
            data.Flightlevel = 300
            Dim seg As New clsAutoRouteSegment(Pt(1, "AAA", 50, 8), Pt(2, "BBB", 51, 8), AutorouteCalcMethod.CALVELIA, 300, 300, ASType.Airway)
            Dim calc = CType(DistanceCalculator.GetDistanceCalculator(data), CALVELIADistanceCalculator)
            calc.CalcDist(New Dictionary(Of String, clsAutoRouteSegment) From {{seg.Id, seg}})
            ' No met files exist yet, so the leg gets the 60 NM great-circle value.
            Assert.Equal(60.0, seg.Dist, 0)
            ' Files are written for STD (12:00) and STD plus 6 hours (18:00), so the wind time
            ' below resolves to 12:00.
            DmiTestFile.Write(Path.Combine(dir, DmiTestFile.FileName(data.STD)), 0, 10, -40)
            DmiTestFile.Write(Path.Combine(dir, DmiTestFile.FileName(data.STD.AddHours(6))), 0, 10, -40)
            calc = CType(DistanceCalculator.GetDistanceCalculator(data), CALVELIADistanceCalculator)
            calc.CalcDist(seg)
            ' Above 61 means the wind made the leg longer than the 60 NM great-circle distance.
            Assert.True(seg.Dist > 61)
            Assert.Equal(New DateTime(2024, 5, 20, 12, 0, 0), calc.GetCALVELIAWindTime(data))
            ' Worked values: 310 gives 300, 330 gives 340, and 600 gives 530.
            Assert.Equal(300, calc.GetESADFL(310))
            Assert.Equal(340, calc.GetESADFL(330))
            Assert.Equal(530, calc.GetESADFL(600))
        End Sub

        ' A route sums its segments, drops a leg to itself, clones and prints its points.
        <Fact>
        Public Sub RouteHoldsSegments()
            Dim adep As New clsAPT(New clsPosition(50, 8), "EDDF")
            Dim a = Pt(1, "AAA", 50, 8), b = Pt(2, "BBB", 51, 8), c = Pt(3, "CCC", 52, 8)
            Dim route As New clsRoute(adep, New List(Of clsAutoRouteSegment), Nothing)
            route.AddSegment(New clsAutoRouteSegment(a, b, 60, AutorouteCalcMethod.Distance, 350, 350, ASType.Airway))
            route.AddSegment(New clsAutoRouteSegment(b, b, 5, AutorouteCalcMethod.Distance, 350, 350, ASType.DCT))
            route.AddSegment(New clsAutoRouteSegment(b, c, 61, AutorouteCalcMethod.Distance, 350, 350, ASType.DCT))
            ' 60 + 61 = 121; the 5 of the BBB-to-BBB leg is not counted.
            Assert.Equal(121.0, route.RouteDistance)
            ' The ADEP ident comes first, then each kept segment's end point, so BBB appears once.
            Assert.Equal("EDDF, BBB, CCC", route.ToString())
            Assert.Equal("CCC", route.GetLastSegment().ToPoint.Identifier)
            Dim copy = route.Clone()
            ' The original still has 2 segments after the copy loses one, so the clone's list is
            ' separate.
            copy.RouteSegments.RemoveAt(1)
            Assert.Equal(2, route.RouteSegments.Count)
            route.Dispose()
            ' After Dispose, the route can no longer calculate its distance.
            Assert.Throws(Of NullReferenceException)(Sub() route.CalculateDistance())
        End Sub

        ' App variables from the VB settings store; only "NO" turns special encoding off.
        <Fact>
        Public Sub LegacySettings()
            ' SaveSetting writes to the VB program settings of the current user, which is where
            ' the adapter reads app variables.
            SaveSetting("AS", "AppVars", "P097_KEY", "value")
            Assert.Equal("value", RegistrySettingsAdapter.GetCurrentUserAppVarSetting("P097_KEY"))
            Assert.Equal("dflt", RegistrySettingsAdapter.GetCurrentUserAppVarSetting("P097_MISSING", "dflt"))
            ' The lowercase "no" leaves special encoding on, so the comparison is case-sensitive.
            SaveSetting("PPS2CB", "Encoding", "Special", "no")
            Assert.True(RegistrySettingsAdapter.SpecialTextEncoding)
            SaveSetting("PPS2CB", "Encoding", "Special", "NO")
            Assert.False(RegistrySettingsAdapter.SpecialTextEncoding)
        End Sub

        ' The enums keep the values the stored settings use.
        <Fact>
        Public Sub EnumValues()
            ' Inserting or reordering enum members would shift these numbers and fail here.
            Assert.Equal(19, CInt(AwyColumns.CruiseTable))
            Assert.Equal(6, CInt(ASType.PACOTS))
            Assert.Equal(2, CInt(AutorouteCalcMethod.CALVELIA))
        End Sub
    End Class
End Namespace
