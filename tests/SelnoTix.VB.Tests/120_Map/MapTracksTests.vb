Imports Map
Imports PPSData.FastroutingData
Imports SelnoTix.Legacy.MapItems
Imports SelnoTix.Legacy.Navigation
Imports SelnoTix.Legacy.NavItems

Namespace MapTests
    Public Class MapTracksTests
        ' Organised tracks rule: the Pacific tracks are loaded only when both airports lie beyond 90 degrees east
        ' or west (Tokyo to San Francisco), not for a flight that ends in Europe, nor without a
        ' position.
        <Fact>
        Public Sub PacificTracksOnlyForPacificFlights()
            Assert.True(clsMap.ShouldUsePACOTS(New clsPosition(35.55, 139.78), New clsPosition(37.62, -122.38)))
            Assert.True(clsMap.ShouldUsePACOTS(New clsPosition(21.32, -157.92), New clsPosition(37.62, -122.38)))
            Assert.False(clsMap.ShouldUsePACOTS(New clsPosition(35.55, 139.78), New clsPosition(49.01, 2.55)))
            Assert.False(clsMap.ShouldUsePACOTS(New clsPosition(35.55, 90), New clsPosition(37.62, -122.38)))
            Assert.False(clsMap.ShouldUsePACOTS(CType(Nothing, clsPosition), New clsPosition(37.62, -122.38)))
        End Sub

        ' An opposite NAT track and a standard route join only their points that have a
        ' position; a point without one draws no line to the map's corner.
        <Fact>
        Public Sub TrackPointWithoutPositionDrawsNoLine()
            Dim track As New clsSRSData With {.Identifier = "A"}
            track.SRSPoints.AddRange({New clsSRSData.clsSRSPoint With {.Position = New clsPosition(47, 6)}, New clsSRSData.clsSRSPoint With {.Position = New clsPosition(47, 12)}, New clsSRSData.clsSRSPoint})
            Dim item As New clsMapItem(track)
            DataLists.NATOppositeSRSList = New List(Of clsMapItem) From {item}
            For Each name In {"DrawOppositeNAT", "DrawSRS"}
                Dim map = MapTests.NewMap()
                Dim water = map.Image.GetPixel(0, 0).ToArgb()
                Dim method = GetType(clsMap).GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                method.Invoke(map, If(name = "DrawSRS", {item}, Nothing))
                Dim p = MapData.NewMapPoint(New clsPosition(47, 12))
                Assert.NotEqual(water, MapTests.Pixel(map, 47, 9).ToArgb())
                Assert.Equal(water, map.Image.GetPixel(p.x \ 2, p.y \ 2).ToArgb())
            Next
            DataLists.NATOppositeSRSList.Clear()
        End Sub
    End Class
End Namespace
