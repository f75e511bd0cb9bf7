Imports SelnoTix.Legacy.AutorouteClasses
Imports SelnoTix.Legacy.Navigation
Imports SelnoTix.Utility.ASGeometry.Primitives
Imports WebAutorouteGenerator

Namespace WebAutoroute
    ' The parts of the auto-route engine that need no NAV2 data: the AUSOTS
    ' track file read from where it is given, and the segment shapes the engine tests for crossings.
    Public Class WebAutorouteGeneratorTests
        ' The AUSOTS file holds one TDM message per track; the name must be a full path.
        <Fact>
        Public Sub AusotsTrackFileFromItsPath()
            Dim dir = Path.Combine(Path.GetTempPath(), "p143", Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(dir)
            Dim file = Path.Combine(dir, "ausots.txt")
            IO.File.WriteAllText(file, "header" & vbCrLf & "(TDM TRK MY15 2401 2402 2403 YPPH 3000S12000E TAMOS RMK/AUSOTS)" & vbCrLf &
                                 "(TDM TRK BP02 2401 2402 2403 YBBN 2500S14000E ARBEY RMK/AUSOTS)")
            Dim tracks = New clsAUSOTSFile().Load(file.Replace("/", "\"))
            Assert.Equal({"AUSOTS TRACK MY15", "AUSOTS TRACK BP02"}, tracks.Select(Function(t) t.ID))
            Assert.Equal("ARBEY", tracks(1).AUSOTSPoints.Last().ID)
            Assert.Empty(New clsAUSOTSFile().Load(Path.Combine(dir, "none.txt").Replace("/", "\")))
            Dim ex = Assert.Throws(Of Exception)(Function() New clsAUSOTSFile().Load("ausots.txt"))
            Assert.Contains("full path", ex.InnerException.Message)
        End Sub

        ' A segment's line and a map box as geography; a box without extent has no shape.
        <Fact>
        Public Sub SegmentAndBoxShapes()
            Dim seg As New clsAutoRouteSegment(SelnoTix.VB.Tests.LegacyAutorouteClasses.AutorouteClassesTests.Pt(1, "AAA", 50, 8),
                                               SelnoTix.VB.Tests.LegacyAutorouteClasses.AutorouteClassesTests.Pt(2, "BBB", 51, 8),
                                               AutorouteCalcMethod.Distance, 350, 350, ASType.Airway)
            Dim line = AutorouteSegmentsExtensionMethods.GetSqlGeographyShape(seg)
            Assert.Equal(2, line.STNumPoints().Value)
            Dim box As New ASBoundingBox(New SelnoTix.Utility.ASGeometry.Coordinates.ASSphereCoord2D(49, 7), New SelnoTix.Utility.ASGeometry.Coordinates.ASSphereCoord2D(52, 9))
            Dim area = AutorouteSegmentsExtensionMethods.GetSqlGeographyShape(box)
            Assert.True(area.STIntersects(line).Value)
            Assert.Null(AutorouteSegmentsExtensionMethods.GetSqlGeographyShape(New ASBoundingBox()))
        End Sub
    End Class
End Namespace
