Imports Map
Imports SelnoTix.Legacy.Navigation

Namespace MapTests
    Public Class MapTracksTests
        ' J7 rule: the Pacific tracks are loaded only when both airports lie beyond 90 degrees east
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
    End Class
End Namespace
