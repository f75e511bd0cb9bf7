' Checks the legacy map items in five ways: map items built from nav objects, map items built from
' nav-database rows by MapItems.GetNavItem, route drawing primitives, area level parsing with the
' world datum, and outline intersection. The only shared state touched is clsWorldShape, which
' holds its datum at class level. AreaLevelsAndWorldDatum therefore sets it back to full-world
' bounds after the date-line case.
Imports System.Drawing
Imports SelnoTix.Legacy.MapItems
Imports SelnoTix.Legacy.Navigation
Imports SelnoTix.Legacy.NavItems

Namespace LegacyMapItems
    Public Class MapItemsTests
        ' A nav object becomes a map item with its id, type, position and colour.
        <Fact>
        Public Sub NavObjectsBecomeMapItems()
            Dim fix As New clsAWYFix(New clsPosition(50, 8), "RAKVA") With {.Icao = "ED", .Awy = "UL602/UN850"}
            Dim item As New clsMapItem(fix)
            Assert.Equal(MapItemType.AWYFix, item.Type)
            Assert.Equal(Colors.AWYFixColor, item.Color)
            Assert.True(item.HasAwys)
            ' The position 50, 8 prints as 500000N 0080000E, degrees, minutes and seconds. The
            ' airway text "UL602/UN850" is split at the slash and joined with a space.
            Assert.Equal("RAKVA (ED) A - 500000N 0080000E AWYS : UL602 UN850", item.ToString("ALL"))
            Dim copy = item.Clone()
            Assert.True(copy.Equals(item))
            ' Clone gives the copy its own position object, yet Equals still holds, so equality
            ' compares values and not references.
            Assert.NotSame(item.Position, copy.Position)
            Dim apt As New clsMapItem(New clsAPT("EDDF", 50, 8, 0, "Frankfurt", 0, 0, "", "EDGG", True, True))
            Assert.Equal(MapItemType.APT, apt.Type)
            Assert.Equal("Frankfurt", apt.Name)
            Assert.Equal("FIR1", New clsMapItem(New clsFIRShape With {.ID = "FIR1"}).Id)
            Assert.Equal(MapItemType.SRS, New clsMapItem(New clsSRSData With {.Identifier = "SRS1"}).Type)
        End Sub

        ' A nav database row (scaled coordinates, frequency in hundredths) becomes the right class.
        <Fact>
        Public Sub DatabaseRowBecomesNavItemOfItsType()
            ' Coordinates arrive scaled by 10000 (500500 gives 50.05 and 86000 gives 8.6), and the
            ' frequency in hundredths (11420 gives 114.2).
            Dim vor = MapItems.GetNavItem("V", "FFM", 500500, 86000, "ED", "Frankfurt", "", 11420, 1, 42, "EDGG", "", "", 10000)
            Assert.IsType(Of clsVOR)(vor.Item)
            Assert.Equal(MapItemType.VOR, vor.Type)
            Assert.Equal(50.05, vor.Position.Latitude, 4)
            Assert.Equal(114.2, CType(vor.Item, clsVOR).Freq, 4)
            Assert.Equal(42, vor.Number)
            ' The type code "N" with "1" as the 12th argument gives clsRVSM. Code "A" with "1" as
            ' the 13th gives an MNPS point, and the unknown code "Z" gives Nothing.
            Dim rvsm = MapItems.GetNavItem("N", "X", 0, 0, "", "", "", 0, 0, 1, "", "1", "", 1)
            Assert.IsType(Of clsRVSM)(rvsm.Item)
            Assert.Equal(MapItemType.MNPSPoint, MapItems.GetNavItem("A", "Y", 0, 0, "", "", "", 0, 0, 1, "", "", "1", 1).Type)
            Assert.Null(MapItems.GetNavItem("Z", "Y", 0, 0, "", "", "", 0, 0, 1, "", "", "", 1))
        End Sub

        ' Route drawing primitives; the triangle size comes from MapItemSize.
        <Fact>
        Public Sub TriangleAndMapPointAreDrawnAroundTheCentre()
            ' Medium puts the corners 4 pixels from the centre. The apex is at 100, 96 (screen y
            ' grows downward, so it points up), and a base corner is at 104, 104.
            Dim t As New clsTriangle(New clsMapPoint(100, 100), MapItemSize.Medium)
            Assert.Equal(New Point(100, 96), t.Points(0))
            Assert.Equal(New Point(104, 104), t.Points(1))
            Assert.Equal(Color.Blue, t.Color)
            Dim p As New clsMapPoint(120, 45)
            p.Position = New clsPosition(1, 2)
            ' ToString(True) appends the position in DMS after the pixel coordinates.
            Assert.Equal("120, 45-010000N 0020000E", p.ToString(True))
            ' 47°30'36" is 47 + 30/60 + 36/3600 = 47.51, and "S" makes it negative. Likewise
            ' 8°15'36" with "W" gives -8.26.
            p.SetLatitudeDMS(47, 30, 36, "S")
            p.SetLongitudeDMS(8, 15, 36, "W")
            Assert.Equal(-47.51, p.Position.Latitude, 4)
            Assert.Equal(-8.26, p.Position.Longitude, 4)
            Dim line As New clsRubberbandLine(New clsPosition(0, 0), New clsPosition(1, 1), "R")
            Assert.Equal(Colors.GreatCircleColor, line.Color)
            Assert.Equal(MapItemType.RouteLine, New clsMapItem(New clsRouteLine(New clsPosition(0, 0), New clsPosition(1, 1), "L")).Type)
        End Sub

        ' Area levels from text, and the world datum across the date line.
        <Fact>
        Public Sub AreaLevelsAndWorldDatum()
            ' The level text "095" parses to 95, and "UNL" gives 999.
            Dim area As New clsRestrAreas("R1", "ED", "095", "UNL", "D", New List(Of clsPosition))
            Assert.Equal(95, area.IntMinFL)
            Assert.Equal(999, area.IntMaxFL)
            ' A box from longitude 170 to -170 crosses the date line and gives datum 1. The full
            ' world box gives 0 and leaves the shared datum as other tests expect it.
            clsWorldShape.Initialize(New clsPosition(-10, 170), New clsPosition(10, -170))
            Assert.Equal(1, clsWorldShape.WorldDatum)
            clsWorldShape.Initialize(New clsPosition(-90, -180), New clsPosition(90, 180))
            Assert.Equal(0, clsWorldShape.WorldDatum)
        End Sub

        ' A route leg crosses an area outline or stays clear of it.
        <Fact>
        Public Sub RouteLegCrossesAreaOutline()
            Dim fir As New clsFIRShape With {.ID = "F"}
            ' The outline is the square from 0,0 to 10,10. The first leg runs along latitude 5
            ' from longitude -5 to 15 and crosses two of its sides. The second runs along latitude
            ' 20, outside it.
            fir.Positions.AddRange({New clsPosition(0, 0), New clsPosition(0, 10), New clsPosition(10, 10), New clsPosition(10, 0)})
            Assert.True(IntersectionCalculator.Intersects(fir, New clsRouteLine(New clsPosition(5, -5), New clsPosition(5, 15), "a")))
            Assert.False(IntersectionCalculator.Intersects(fir, New clsRouteLine(New clsPosition(20, -5), New clsPosition(20, 15), "b")))
        End Sub
    End Class
End Namespace
