' Checks the legacy navigation item classes by building them from literal constructor arguments or
' track-message text and asserting what they derive: positions, region prefixes, display strings,
' distances, availability states and parsed track points. Each test builds its own objects and
' shares no state with the others, so the tests need no order.
Imports Availability
Imports SelnoTix.Legacy.Navigation
Imports SelnoTix.Legacy.NavItems

Namespace LegacyNavItems
    Public Class NavItemsTests
        ' An airport record; its ICAO region comes from the FIR.
        <Fact>
        Public Sub AirportHoldsPositionElevationAndRegion()
            ' The FIR EDGG yields the region ED, and the elevation 364 becomes the position's
            ' elevation; an airport built from an id alone has an empty region.
            Dim apt As New clsAPT("EDDF", 50.03, 8.57, 1, "Frankfurt", 364, 4000, "FRA", "EDGG", True, True)
            Assert.Equal(50.03, apt.Position.Latitude, 4)
            Assert.Equal(364.0, apt.Position.Elevation)
            Assert.Equal("ED", apt.Icao)
            Assert.Equal("", New clsAPT("X").Icao)
        End Sub

        ' An airway keeps one segment per position; its text names the first and last ICAO.
        <Fact>
        Public Sub AirwayKeepsOneSegmentPerPosition()
            Dim awy As New clsAirWay("UL602")
            awy.AddSegment(New clsAirWaySegment("UL602", "AAA", "", 50, 245, "", 90, "", "ED", 50, 8, "", "EDGG", False, True))
            ' This segment repeats AAA at the same position and differs only in its last flag, so
            ' it is not added and the count stays at two.
            awy.AddSegment(New clsAirWaySegment("UL602", "AAA", "", 50, 245, "", 90, "", "ED", 50, 8, "", "EDGG", False, False))
            awy.AddSegment(New clsAirWaySegment("UL602", "BBB", "", 50, 245, "", 90, "F", "LF", 49, 5, "", "LFFF", True, True))
            Assert.Equal(2, awy.AwySegments.Count)
            ' The text takes the regions of the first segment (ED) and the last (LF).
            Assert.Equal("UL602 (ED-LF)", awy.ToString())
            Assert.Equal("UL602-AAA (50-245, W)", awy.AwySegments(0).ToString())
            Assert.Equal("C", awy.AwySegments(1).Closed)
            ' The position 50, 8 is written as degrees and minutes with hemisphere letters: 5000N
            ' 00800E.
            Assert.Equal("5000N 00800E", awy.AwySegments(0).Ui_Position)
            Dim fix As New clsAWYFix(New clsPosition(1, 2), "FIX")
            Assert.IsAssignableFrom(Of clsNAVItem)(fix)
        End Sub

        ' SID distance along its points and its unique id.
        <Fact>
        Public Sub SidDistanceAndUniqueId()
            Dim sid As New clsSidData(12, "EDDF", "ABCD1A", "25C", 0)
            sid.DepPoints = New List(Of clsSidPoint) From {
                New clsSidPoint("P1", New clsPosition(50, 8), "EDGG"),
                New clsSidPoint("P2", Nothing, "EDGG"),
                New clsSidPoint("ABCDE", New clsPosition(51, 8), "EDGG")}
            sid.CalculateDistance()
            ' P2 has no position and is skipped, so the distance runs from 50N to 51N along 8E:
            ' one degree of latitude, 60 nm.
            Assert.Equal(60.0, sid.Dist)
            ' The unique id joins 12, the first point, the last point and the runway 25C with
            ' hyphens.
            Assert.Equal("12-P1-ABCDE-25C", sid.UniqueId)
            ' The ID takes the last point ABCDE plus the 1A that ends the name ABCD1A.
            Assert.Equal("ABCDE1A", sid.ID)
            Dim star As New clsStarData("EDDF", "XYZ1B", "07L", 0)
            star.ArrPoints = New List(Of clsStarPoint) From {New clsStarPoint("S1", New clsPosition(50, 9), "EDGG")}
            Assert.Equal("S1", star.FirstPoint().ID)
        End Sub

        ' A CDR's state at a time, and a CRAM applied to its weekday.
        <Fact>
        Public Sub ConditionalRouteStateFollowsCram()
            ' Each weekday gets 24 characters, one per hour, all set to 1.
            Dim hours As String = New String("1"c, 24)
            Dim cdr As New clsCDRData("UL602", "AAA", "BBB", 100, 300, "", "2", hours, hours, hours, hours, hours, hours, hours, Date.Today, Date.Today.AddDays(30), "/AAA/BBB/")
            ' The availability argument 2 makes the default CDR2.
            Assert.Equal(AvailType.CDR2, cdr.DefaultAvail)
            Dim monday As New Date(2024, 3, 4, 10, 0, 0)
            ' 4 March 2024 is a Monday, and its hour 10 holds 1.
            Assert.Equal("1", cdr.GetState(monday))
            ' This CRAM window runs from 08:00 to 12:00 and covers 10:00, so that hour's state
            ' becomes 4.
            cdr.ApplyCRAM(New clsCRAMData With {.AirRouteType = "LCATSRTE", .ValidFrom = monday.AddHours(-2), .ValidTo = monday.AddHours(2)})
            Assert.Equal("4", cdr.GetState(monday))
            ' Tuesday lies outside the window and keeps its 1.
            Assert.Equal("1", cdr.GetState(monday.AddDays(1)))
            cdr.ApplyCRAM(New clsCRAMData With {.AirRouteType = "LCATSRTE", .ValidFrom = monday.AddHours(12), .ValidTo = monday.AddHours(16)})
            Assert.Equal("4", cdr.GetState(monday.AddHours(15)))
            ' The clone's Monday is still the 24 ones, so the applied CRAMs do not show in it.
            Assert.Equal(hours, cdr.Clone().Monday.ToString())
        End Sub

        ' RAD airport/FIR lists; an exclusion wins over an inclusion.
        <Fact>
        Public Sub RadListsIncludeAndExclude()
            Dim rad As New clsRADData(1, "A", "UL602", "AAA", "BBB", False, False, "100", "300", "/ED/", "", "", "", "", "", "", "", "")
            ' The arguments are airport, FIR, inclusion list and exclusion list; /ED/ matches EDDF
            ' through its region.
            Assert.True(rad.CheckIcao("EDDF", "EDGG", "/ED/", Nothing))
            Assert.False(rad.CheckIcao("EDDF", "EDGG", "/ED/", "/EDDF/"))
            Assert.True(rad.CheckIcao("LFPG", "LFFF", "/ALL/", Nothing))
            ' With no inclusion list, nothing is included.
            Assert.False(rad.CheckIcao("LFPG", "LFFF", Nothing, Nothing))
            ' A two-letter airport id throws instead of returning false.
            Assert.Throws(Of Exception)(Function() rad.CheckIcao("ED", "EDGG", "/ED/", Nothing))
        End Sub

        ' A westbound PACOTS message gives the track id and its points.
        <Fact>
        Public Sub PacotsMessageGivesTrackAndPoints()
            ' The line feed after ALPHA starts a second route without an RTS/ tag, so the message
            ' gives two routes.
            Dim msg = "(TDM TRK C 2 JAN FEB KULUR KOKSU 41N170E 43N180E RTS/PAE ALPHA" & vbLf & "BRAVO CHARLIE RMK/X)"
            Dim track As New clsPACOTSData(msg)
            Assert.Equal("PACOTS TRACK C", track.ID)
            ' The points are the words between the two date words and RTS/.
            Assert.Equal(New String() {"KULUR", "KOKSU", "41N170E", "43N180E"}, track.PACOTSPoints.Select(Function(p) p.ID).ToArray())
            Assert.Equal("43N180E", track.LastPoint().ID)
            Assert.Equal(2, track.Rts.Count)
            ' Route ids append -Rt and a 1-based index to the track id.
            Assert.Equal("PACOTS TRACK C-Rt 2", track.Rts(1).ID)
            Assert.True(clsPosition.IsPosition(track.LastPoint().ID))
            Assert.Equal(2, New clsPACOTSData("(TDM TRK C 2 JAN FEB KULUR RTS/PAE ALPHA RTS/SEA BRAVO RMK/X)").Rts.Count)
        End Sub

        ' An AUSOTS TDM message gives the track, its points and side routes.
        <Fact>
        Public Sub AusotsMessageGivesTrackAndRoutes()
            Dim msg = "(TDM TRK MY15 2401 2402 2403 YPPH 3000S12000E TAMOS RTS/YPPH PH1 RMK/AUSOTS)"
            Dim track As New clsAUSOTSData(msg)
            Assert.Equal("AUSOTS TRACK MY15", track.ID)
            ' ValidFrom comes from the second date group, 2402, written as 202402.
            Assert.Equal("202402", track.ValidFrom)
            Assert.Equal(New String() {"YPPH", "3000S12000E", "TAMOS"}, track.AUSOTSPoints.Select(Function(p) p.ID).ToArray())
            Assert.Equal(New String() {"YPPH", "PH1"}, track.Rts.Single().AUSOTSPoints.Select(Function(p) p.ID).ToArray())
            Assert.Equal(2, New clsAUSOTSData("(TDM TRK MY15 2401 2402 2403 YPPH RTS/YPPH PH1 RTS/YMML ML1 RMK/AUSOTS)").Rts.Count)
            ' A message that holds only words and no RTS/ gives no points.
            Assert.Empty(New clsAUSOTSData("(TDM TRK MY15 2401 2402 2403 NO TRACK TODAY)").AUSOTSPoints)
        End Sub

        ' A passenger-info point gets its position from the given coordinates.
        <Fact>
        Public Sub PaxInfoPointHasPosition()
            Dim info As New clsPaxInfo(7, "V", "Volcano", "", 63.6, -19.6)
            Assert.Equal(63.6, info.Position.Latitude, 4)
            Assert.Equal(-19.6, info.Position.Longitude, 4)
        End Sub

        ' The nav item codes are the letters of the nav database.
        <Fact>
        Public Sub NavItemTypesAreTheDatabaseLetters()
            ' The VOR code equals the character code of V.
            Assert.Equal(AscW("V"c), CInt(NAVItemType.VOR))
            Assert.Equal(4, CInt(UDWPColumns.Lat))
            Assert.Equal(6, CInt(SRDTypes.EXITNATU))
        End Sub
    End Class
End Namespace
