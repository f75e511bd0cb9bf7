Imports System.Messaging
Imports CALVELIA

Namespace CalveliaWindTests
    ' The wind calculator on forecast files that the test writes (see DmiTestFile): a European file for
    ' 12 UTC with wind from the north and one for 18 UTC with 20 kt more.
    Public Class CalveliaTests
        Implements IDisposable

        Private ReadOnly m_Dir As String = Path.Combine(Path.GetTempPath(), "p063", Guid.NewGuid().ToString("N"))
        Private ReadOnly m_Noon As New DateTime(2024, 5, 20, 12, 0, 0)

        Public Sub New()
            Directory.CreateDirectory(m_Dir)
            DmiTestFile.Write(Path.Combine(m_Dir, DmiTestFile.FileName(m_Noon)), 0, 10, -40)
            DmiTestFile.Write(Path.Combine(m_Dir, DmiTestFile.FileName(m_Noon.AddHours(6))), 0, 30, -40)
        End Sub

        ' Flying north into a 35 kt wind from the north the still-air distance is longer by
        ' TAS/(TAS-35); flying south it is shorter; a second call on the same controller reads the files again.
        <Fact>
        Public Sub StillAirDistanceOfSegments()
            Dim north As New clsCALVELIA(55.0, 57.0, 12.6, 12.6, 300, m_Noon, 450)
            Dim south As New clsCALVELIA(57.0, 55.0, 12.6, 12.6, 300, m_Noon, 450)
            Dim controller As New CALVELIAController(m_Dir, False)

            Assert.True(controller.CalculateCALVELIA(north))
            Assert.True(controller.CalculateCALVELIA(New List(Of clsCALVELIA) From {south}))

            Dim distance = Calculator.FindGCDistanceInNM(55.0, 12.6, 57.0, 12.6)
            Assert.Equal(distance * 450 / (450 - 35), north.CALVELIA, 6)
            Assert.Equal(distance * 450 / (450 + 35), south.CALVELIA, 6)
        End Sub

        ' Without a forecast file for the time the segment gets 0; the flight level is kept within 50-530.
        <Fact>
        Public Sub NoFileGivesZeroAndLevelsAreClamped()
            Dim high As New clsCALVELIA(55.0, 57.0, 12.6, 12.6, 600, m_Noon, 450)
            Dim late As New clsCALVELIA(55.0, 57.0, 12.6, 12.6, 300, m_Noon.AddDays(3), 450)

            Assert.True(New CALVELIAController(m_Dir, False).CalculateCALVELIA(New List(Of clsCALVELIA) From {high, late}))

            Assert.Equal(530, high.flightLevel)
            Assert.True(high.CALVELIA > Calculator.FindGCDistanceInNM(55.0, 12.6, 57.0, 12.6))
            Assert.Equal(0.0, late.CALVELIA)
        End Sub

        ' The wind at a point, interpolated in time between the two files, or from the nearest file.
        <Fact>
        Public Sub PointWindInTime()
            Dim controller As New CALVELIAController(m_Dir, True)
            Dim threePm = m_Noon.AddHours(3)

            Dim interpolated As New FcstPointWind(55.6, 12.6, 300, threePm, Service.GetFileNames(GrbwDate.FindDmiFileTimes(threePm, True)), True)
            Dim nearest As New FcstPointWind(55.6, 12.6, 310, m_Noon.AddHours(2), Service.GetFileNames(GrbwDate.FindDmiFileTimes(m_Noon.AddHours(2), False)), False)
            Service.CloseFS()

            Assert.Equal(0, interpolated.WindDirection)
            Assert.Equal(45, interpolated.WindSpeed)
            Assert.Equal(35, nearest.WindSpeed)
        End Sub

        ' Which forecast times a time needs, their file names, and the rounding to the minute.
        <Fact>
        Public Sub ForecastTimesAndFileNames()
            Assert.Equal({"24052012", "24052018"}, GrbwDate.FindDmiFileTimes(New DateTime(2024, 5, 20, 14, 20, 0), True))
            Assert.Equal({"24052012"}, GrbwDate.FindDmiFileTimes(New DateTime(2024, 5, 20, 14, 20, 0), False))
            Assert.Equal({"24052018"}, GrbwDate.FindDmiFileTimes(New DateTime(2024, 5, 20, 16, 0, 0), False))
            Assert.Equal({"24052018"}, GrbwDate.FindDmiFileTimes(New DateTime(2024, 5, 20, 17, 59, 40), True))
            Assert.Equal("D4052012.DMI", GrbwDate.GetDmiFileName("24052012", m_Dir))
            Assert.Equal(New DateTime(2024, 5, 20, 10, 16, 0), GrbwDate.RoundTimeToNearestMinute(New DateTime(2024, 5, 20, 10, 15, 30)))
            Assert.True(Service.EurCoverage(55, 12, 60, 25))
            Assert.False(Service.CoverageOK(DMIFILES.Coverage.NORTH, 10, 0, -1, 0))
        End Sub

        ' The DMI area of a position and the nearest grid point's number in it.
        <Fact>
        Public Sub GridAreaAndPoint()
            Dim grid As New GRIDSYSTEM.GridSystem
            Dim area = grid.FindRelevantArea(55.6, 12.6)

            Assert.Equal(DMIFILES.GRID_Area.Area_37, area.AreaNumber)
            Assert.Equal(DMIFILES.GRID_Area.Area_38, grid.FindRelevantArea(30, 100).AreaNumber)
            Dim point = grid.FindClosestGridPoint(55.6, 12.6, area)
            Assert.InRange(point, 1, DmiTestFile.PointsPerUnit)
            Assert.NotEqual(point, grid.FindClosestGridPoint(56.9, 12.6, area))
        End Sub

        ' Great-circle distance and course, and the head/tail wind component.
        <Fact>
        Public Sub GreatCircleAndWind()
            Assert.Equal(60.0, Calculator.FindGCDistanceInNM(0, 0, 1, 0), 1)
            Assert.Equal(360.0, Calculator.FindGCCourse(50, 10, 51, 10))
            Assert.Equal(270.0, Calculator.FindGCCourse(0, 10, 0, 11), 6)
            Assert.Equal(40, Calculator.GetHeadTailWindComponent(40, 90, 90))
            Assert.Equal(-40, Calculator.GetHeadTailWindComponent(40, 270, 90))
            Assert.Equal(100 * 400 / 380, Calculator.FindCALVELIA(400, 20, 270, 90, 100), 6)
        End Sub

        ' Application variables are kept in the VB program settings with the list of their names.
        <Fact>
        Public Sub AppVarsAreKeptByName()
            Dim name = "CalveliaTest" & Guid.NewGuid().ToString("N")
            CALVELIA.SELNOTIX.AsAppVars.SetAppVar(name, "EKCH")
            CALVELIA.SELNOTIX.AsAppVars.SetAppVar(name, "ESSA")
            Try
                Assert.Equal("ESSA", CALVELIA.SELNOTIX.AsAppVars.GetAppVar(name))
                Assert.Equal("ESSA", CALVELIA.SELNOTIX.AsAppVars.GetAppVars()(name))
                Assert.Equal("none", CALVELIA.SELNOTIX.AsAppVars.GetAppVar(name & "x", "none"))
            Finally
                DeleteSetting("AS", "AppVars", name)
            End Try
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Directory.Delete(m_Dir, True)
        End Sub
    End Class

    ' 005's error-queue test reads the same queue, so this class runs in its collection, one after the other.
    <Collection("Test collection for SelnoTix.VB.Tests.LegacyErrorReporting.ErrorClientTests")>
    Public Class CalveliaErrorQueueTests
        ' An error report goes to the private queue TSERRORQUE with the flags of its media type
        ' (under Mono, System.Messaging hands the queue to RabbitMQ). Mail is not sent from here.
        <Fact>
        Public Sub ErrorIsQueued()
            Dim subject = "CALVELIA test " & Guid.NewGuid().ToString("N")
            CALVELIA.SELNOTIX.ErrorClient.SendError(CALVELIA.SELNOTIX.ErrorMediaType.both_LocalOnMail, subject, "wind file missing")

            Dim queue = CALVELIA.SELNOTIX.ErrorClient.GetQ(".\private$\TSERRORQUE")
            queue.Formatter = New XmlMessageFormatter(New Type() {GetType(CALVELIA.SELNOTIX.ErrorClient.TSErrorStructure)})
            Dim received As CALVELIA.SELNOTIX.ErrorClient.TSErrorStructure
            Do
                received = CType(queue.Receive(TimeSpan.FromSeconds(10)).Body, CALVELIA.SELNOTIX.ErrorClient.TSErrorStructure)
            Loop Until received.Subject = subject
            Assert.Equal("wind file missing", received.Body)
            Assert.True(received.LogOnDisk AndAlso received.SendAsMail AndAlso received.DisplayInTaskbar)
            Assert.False(received.SendAsSMS)
        End Sub
    End Class
End Namespace
