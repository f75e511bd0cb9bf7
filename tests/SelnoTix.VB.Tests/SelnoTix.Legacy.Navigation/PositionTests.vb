' Checks clsPosition against hand-worked numbers on short legs. Most expected values follow from
' 60 nautical miles to one degree of arc on a meridian or the equator. The format tests write a
' position and parse it back.
Imports SelnoTix.Legacy.Navigation

Namespace LegacyNavigation
    ' clsPosition: great-circle distance and course, positions along the circle, and the text
    ' formats that callers write and read back.
    Public Class PositionTests
        <Fact>
        Public Sub DistanceCourseAndTimeOnTheGreatCircle()
            Dim a As New clsPosition(50, 10)
            Dim b As New clsPosition(51, 10)
            ' One degree of latitude along the 10E meridian is 60 nm, so due north is 360 and the
            ' way back is 180.
            Assert.Equal(60.0, a.GCDistanceTo(b), 3)
            Assert.Equal(360.0, a.CourseTo(b), 3)
            Assert.Equal(180.0, b.CourseTo(a), 3)
            ' 60 nm at a speed of 240 per hour takes a quarter hour, 15 minutes.
            Assert.Equal(15.0, a.GCTimeToPos(b, 240), 3)
            ' The window -10 to 10 wraps through north and holds 360; 90 to 270 does not.
            Assert.True(a.CourseBetweenMinMax(b, -10, 10))
            Assert.False(a.CourseBetweenMinMax(b, 90, 270))
        End Sub

        <Fact>
        Public Sub PositionsAlongTheCircleLieOnIt()
            Dim a As New clsPosition(0, 0)
            Dim b As New clsPosition(0, 90)
            ' Part 1 of 2 is the midpoint of the quarter equator, so longitude 45.
            Dim mid = a.FindIntermediateGCPosition(b, 1, 2)
            Assert.Equal(0.0, mid.Latitude, 4)
            Assert.Equal(45.0, mid.Longitude, 4)
            ' 600 nm along the equator at 60 nm a degree reaches 10E.
            Dim east = a.DistanceCourse(600, 90)
            Assert.Equal(10.0, east.Longitude, 3)
            Assert.Equal(0.0, east.Latitude, 3)
            Dim along = a.FindIntermediateGCPositionByDistance(b, 60)
            Assert.Equal(1.0, along.Longitude, 3)
        End Sub

        <Fact>
        Public Sub FormatsAreReadBack()
            Dim p As New clsPosition(52.5083333, -13.2625)
            ' 52.5083333 is 52°30'30" and -13.2625 is 13°15'45"W; DegMin rounds 30.5' to 31 and
            ' 15.75' to 16.
            Assert.Equal("523030N 0131545W", p.ToString())
            Assert.Equal("5231N 01316W", p.ToString(clsPosition.PositionFormats.DegMin))
            Assert.Equal("0131545W", p.ToString(clsPosition.PositionFormats.DMS, clsPosition.PositionParts.Longitude))
            For Each f In {clsPosition.PositionFormats.DMS, clsPosition.PositionFormats.DecimalDegrees, clsPosition.PositionFormats.MinutesAndDecimals, clsPosition.PositionFormats.Aviation}
                Dim back = clsPosition.GetPositionFromString(p.ToString(f))
                Assert.Equal(52.5083, back.Latitude, 3)
                Assert.Equal(-13.2625, back.Longitude, 3)
            Next
            ' True writes whole degrees only; False adds minutes.
            Assert.Equal("52N020W", clsPosition.FormatATCPosition(New clsPosition(52, -20), True))
            Assert.Equal("5200N02000W", clsPosition.FormatATCPosition(New clsPosition(52, -20), False))
        End Sub

        <Fact>
        Public Sub OnlyPositionTextIsAPosition()
            Assert.True(clsPosition.IsPosition("45N140W"))
            Assert.True(clsPosition.IsPosition("N43 E150"))
            ' 30 minutes is 0.5 degree, and S makes the latitude negative.
            Assert.Equal(-45.5, clsPosition.GetPositionFromString("4530S17000E").Latitude, 4)
            Assert.False(clsPosition.IsPosition("RAKVA"))
            ' A latitude of 95 is beyond 90.
            Assert.False(clsPosition.IsPosition("9530N01000E"))
            ' 75 minutes is more than 59.
            Assert.False(clsPosition.IsPosition("5275N01000E"))
            Assert.Null(clsPosition.GetPositionFromString(""))
        End Sub

        <Fact>
        Public Sub UserFileTextAndEquality()
            Dim p As New clsPosition("N52:30.5", "W013:15")
            ' 30.5 minutes is 0.50833 degree.
            Assert.Equal(52.50833, p.Latitude, 4)
            Assert.Equal(-13.25, p.Longitude, 4)
            Assert.True(New clsPosition(1, 2).Equals(New clsPosition(1, 2)))
            Assert.False(New clsPosition(1, 2).Equals(New clsPosition(2, 1)))
        End Sub
    End Class
End Namespace
