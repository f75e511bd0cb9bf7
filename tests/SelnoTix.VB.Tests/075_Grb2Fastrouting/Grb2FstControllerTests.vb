Imports Grb2Fastrouting
Imports Grb2Fastrouting.DMIFILES

Namespace Grb2FastroutingTests
    ' The forecast files are written by the test into its own folder: a European file for 12 UTC and
    ' one for 18 UTC with 20 kt more wind and a temperature 12 degrees higher.
    Public Class Grb2FstControllerTests
        Implements IDisposable

        Private ReadOnly m_Dir As String = Path.Combine(Path.GetTempPath(), "p075", Guid.NewGuid().ToString("N"))
        Private ReadOnly m_Noon As New DateTime(2024, 3, 15, 12, 0, 0)

        Public Sub New()
            Directory.CreateDirectory(m_Dir)
            DmiTestFile.Write(Path.Combine(m_Dir, DmiTestFile.FileName(m_Noon)), 270, 10, -40)
            DmiTestFile.Write(Path.Combine(m_Dir, DmiTestFile.FileName(m_Noon.AddHours(6))), 270, 30, -28)
        End Sub

        ' At a standard time and level the values of that level come back (FL300 is the 6th level).
        <Fact>
        Public Sub OnePositionAtStandardTimeAndLevel()
            Dim controller As New Grb2FstController(m_Dir)

            controller.ProcessMetData_OnePosition(55.6, 12.6, 300, m_Noon)

            Assert.Equal(270, controller.MetPointData.WindDirection)
            Assert.Equal(35, controller.MetPointData.WindSpeed)
            Assert.Equal(-40, controller.MetPointData.Temperature)
            ' The same controller serves the next point.
            controller.ProcessMetData_OnePosition(50.0, 8.0, 340, m_Noon)
            Assert.Equal(40, controller.MetPointData.WindSpeed)
        End Sub

        ' Between two forecast times the values are interpolated in time; outside the files or
        ' outside the European area all three are 999.
        <Fact>
        Public Sub InterpolatesInTimeAndGives999WithoutData()
            Dim controller As New Grb2FstController(m_Dir)
            controller.ProcessMetData_OnePosition(55.6, 12.6, 300, m_Noon.AddHours(3))
            Assert.Equal(45, controller.MetPointData.WindSpeed)
            Assert.Equal(-34, controller.MetPointData.Temperature)

            Dim outside As New Grb2FstController(m_Dir)
            outside.ProcessMetData_OnePosition(40.6, -73.8, 300, m_Noon)
            Assert.Equal(999, outside.MetPointData.WindSpeed)
            Dim noFile As New Grb2FstController(m_Dir)
            noFile.ProcessMetData_OnePosition(55.6, 12.6, 300, m_Noon.AddDays(1))
            Assert.Equal(999, noFile.MetPointData.WindDirection)
            Assert.Equal(999, noFile.MetPointData.Temperature)
        End Sub

        ' A list of points comes back in its order, with 999 where a point has no data.
        <Fact>
        Public Sub ListOfPoints()
            Dim points As New ArrayList From {
                New MetPoint(55.6, 12.6, 240, m_Noon),
                New MetPoint(-33.9, 18.6, 240, m_Noon),
                New MetPoint(60.2, 11.1, 180, m_Noon)}

            Dim result = New Grb2FstController(m_Dir).GetMetData_Array(points)

            Assert.Equal(3, result.Count)
            Assert.Equal(30, CType(result(0), MetPoint).WindSpeed)
            Assert.Equal(999, CType(result(1), MetPoint).WindSpeed)
            Assert.Equal(25, CType(result(2), MetPoint).WindSpeed)
            Assert.Equal(60.2, CType(result(2), MetPoint).LAT)
        End Sub

        ' Clamp and vertical interpolation: FL20 is read at FL50; FL320 lies between FL300 (35 kt) and FL340 (40 kt);
        ' FL510 (the max-wind level, 70 kt) and FL550 stay inside the levels of the file, FL550 read just below
        ' the top one, FL530 (55 kt), and neither gives 999.
        <Fact>
        Public Sub LevelsAreClampedAndInterpolated()
            Dim controller As New Grb2FstController(m_Dir)
            controller.ProcessMetData_OnePosition(55.6, 12.6, 20, m_Noon)
            Assert.Equal(10, controller.MetPointData.WindSpeed)

            controller.ProcessMetData_OnePosition(55.6, 12.6, 320, m_Noon)
            Assert.InRange(controller.MetPointData.WindSpeed, 36, 39)

            controller.ProcessMetData_OnePosition(55.6, 12.6, 510, m_Noon)
            Assert.Equal(70, controller.MetPointData.WindSpeed)
            controller.ProcessMetData_OnePosition(55.6, 12.6, 550, m_Noon)
            Assert.InRange(controller.MetPointData.WindSpeed, 55, 57)
            Assert.Equal(-40, controller.MetPointData.Temperature)
        End Sub

        ' The file names for a time, the coverage judged from the file size, and what it covers.
        <Fact>
        Public Sub FileNamesAndCoverage()
            Dim reader As New GrbFileReader(m_Dir)

            Dim names = reader.GetFileNames(m_Noon.AddHours(2))

            Assert.Equal({DmiTestFile.FileName(m_Noon), DmiTestFile.FileName(m_Noon.AddHours(6))}, names.Cast(Of String)())
            Assert.Equal(Coverage.EUR, reader.GetMinAvailableCoverage(names))
            Assert.True(reader.CoverageOK(Coverage.EUR, 55.6, 12.6))
            Assert.False(reader.CoverageOK(Coverage.EUR, 55.6, 61))
            Assert.True(reader.CoverageOK(Coverage.NORTH, 40, -120))
            Assert.False(reader.CalculationImpossible)
            reader.GetFileNames(m_Noon.AddHours(-2))
            Assert.True(reader.CalculationImpossible)
        End Sub

        ' A position finds its DMI area and the nearest grid point with its four neighbours.
        <Fact>
        Public Sub GridAreaAndNeighbours()
            Dim grid As New GRIDSYSTEM.GridSystem

            Dim area = grid.FindRelevantArea(55.6, 12.6)
            Dim points = grid.GetClosestPointWithNeighbours(55.6, 12.6, area)

            Assert.Equal(GRIDSYSTEM.GRID_Area.Area_37, area.AreaNumber)
            Assert.Equal(-30.0, area.StartLon)
            Assert.Equal({"current", "west", "east", "north", "south"}.OrderBy(Function(k) k), points.Keys.OrderBy(Function(k) k))
            Assert.Equal(points("current").PointNumber - 1, points("west").PointNumber)
            Assert.True(points("north").PointNumber > points("current").PointNumber)
        End Sub

        ' Longitude 330 is the European area's western border (-30); a point on an area's border
        ' has its west or east neighbour one grid step beyond, in the next area, not on the same place.
        <Fact>
        Public Sub BorderPointsHaveNeighboursBeyondTheBorder()
            Dim grid As New GRIDSYSTEM.GridSystem
            Dim area = grid.FindRelevantArea(55.6, 330)
            Assert.Equal(-30.0, area.StartLon)
            Dim west = grid.GetClosestPointWithNeighbours(55.6, 330, area)("west")
            Dim east = grid.GetClosestPointWithNeighbours(55.6, 59.9, area)("east")
            Assert.True(New GRIDSYSTEM.GridArea(GRIDSYSTEM.GRID_Area.Area_40).GetAllPointsInTheArea()(west.PointNumber - 1).PointLon < 329)
            Assert.True(New GRIDSYSTEM.GridArea(GRIDSYSTEM.GRID_Area.Area_38).GetAllPointsInTheArea()(east.PointNumber - 1).PointLon > 61)
        End Sub

        ' Wind components to speed (kt) and direction, and the layout of the levels in the file.
        <Fact>
        Public Sub UnitsAndLayout()
            Dim wind = CustomFilesCalculator.ConvertWindData(3, 4)
            Assert.Equal(10, wind.GetValue(0))
            Assert.Equal(53, wind.GetValue(1))
            Assert.Equal(233, CustomFilesCalculator.ConvertWindData(-3, -4).GetValue(1))

            Assert.Equal(Level_Name.Mb_300, CustomFilesCalculator.GetNearestLevel(310))
            Assert.Equal(FL.FL_390, CustomFilesCalculator.MbToFL(Level_Name.Mb_200))
            Assert.Equal(35 * DmiTestFile.PointsPerUnit, CustomFilesCalculator.GetAreaBuffer())
            Assert.Equal(3 * 35 * DmiTestFile.PointsPerUnit, CustomFilesCalculator.GetAreaOffset(Grb2Fastrouting.DMIFILES.GRID_Area.Area_40))
        End Sub

        ' A point's data with its turbulence index; a field that is the same at every grid point has
        ' no deformation and so no turbulence, one whose speed changes from point to point has both.
        <Fact>
        Public Sub PointDataWithEllrodIndex()
            Dim reader As New GrbFileReader(m_Dir)
            Dim point As New PointData(55.6, 12.6, 300, m_Noon, reader.GetFileNames(m_Noon), reader)
            point.FindEllrodIndex()
            Assert.Equal(35, point.WindSpeed)
            Assert.Equal(0.0, point.WindDef)
            Assert.Equal(0.0, point.EllrodIndex)

            Dim sheared = m_Noon.AddDays(2)
            DmiTestFile.Write(Path.Combine(m_Dir, DmiTestFile.FileName(sheared)), 270, 10, -40, oddSpeed:=20)
            Dim turbulent As New PointData(55.6, 12.6, 60, sheared, reader.GetFileNames(sheared), reader)
            turbulent.FindEllrodIndex()
            reader.CloseFS()
            Assert.True(turbulent.WindDef > 0)
            Assert.True(turbulent.EllrodIndex > 0)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Directory.Delete(m_Dir, True)
        End Sub
    End Class
End Namespace
