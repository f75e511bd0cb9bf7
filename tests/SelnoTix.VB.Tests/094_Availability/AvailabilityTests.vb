Imports Availability

Namespace AvailabilitySlots
    ' clsAvailability: a period cut into slots, each holding an AvailType digit.
    Public Class AvailabilityTests
        Private Shared ReadOnly Day As New Date(2024, 3, 4)

        ' A day of 24 slots filled with the default.
        <Fact>
        Public Sub DayPeriodGivesTwentyFourDefaultSlots()
            Dim a As New clsAvailability(AvailPeriod.Day, Day, AvailType.CDR1)
            Assert.Equal(Day, a.PeriodStart)
            Assert.Equal(Day.AddDays(1), a.PeriodEnd)
            Assert.Equal(New String("1"c, 24), a.ToString())
            Dim w As New clsAvailability(AvailPeriod.Week, Day.AddDays(6))
            Assert.Equal(Day, w.PeriodStart)
            Assert.Equal(7, w.Length)
        End Sub

        ' A minute or an hour is taken at the reference time of its day, whatever the time is now.
        <Fact>
        Public Sub MinuteAndHourStartAtTheReferenceTime()
            Dim at = Day.AddHours((Now.Hour + 12) Mod 24).AddMinutes(37).AddSeconds(20)
            Dim m As New clsAvailability(AvailPeriod.Minute, at)
            Assert.Equal(at.AddSeconds(-20), m.PeriodStart)
            Assert.Equal(at.AddSeconds(40), m.PeriodEnd)
            Dim h As New clsAvailability(AvailPeriod.Hour, at)
            Assert.Equal(at.AddMinutes(-37).AddSeconds(-20), h.PeriodStart)
            Assert.Equal(60, h.Length)
        End Sub

        ' A schedule string is read into slots and written back unchanged.
        <Fact>
        Public Sub ScheduleStringRoundTrips()
            Dim a As New clsAvailability(Day, Day.AddDays(1), "012345")
            Assert.Equal(6, a.Length)
            Assert.Equal("012345", a.ToString())
        End Sub

        ' Slots whose end lies in (start, end] are marked.
        <Fact>
        Public Sub WindowMarksSlotsEndingInside()
            Dim a As New clsAvailability(Day, Day.AddDays(1))
            a.SetAvailability(Day.AddHours(8.5), Day.AddHours(11), AvailType.CDR1CLOSED)
            Assert.Equal("000000004440000000000000", a.ToString())
        End Sub

        <Fact>
        Public Sub WindowOutsideThePeriodIsRefused()
            Dim a As New clsAvailability(Day, Day.AddDays(1))
            Dim ex = Assert.Throws(Of Exception)(Sub() a.SetAvailability(Day.AddHours(-1), Day.AddHours(2), AvailType.CDR2))
            Assert.Equal("Start time is outside scope", ex.InnerException.Message)
            ex = Assert.Throws(Of Exception)(Sub() a.SetAvailability(Day.AddHours(5), Day.AddHours(2), AvailType.CDR2))
            Assert.Equal("Start time must be before End time", ex.InnerException.Message)
        End Sub

        ' Single slots by index; setting the length rebuilds all slots.
        <Fact>
        Public Sub SlotsAreReadAndWrittenByIndex()
            Dim a As New clsAvailability(Day, Day.AddDays(1), 4)
            a(2) = "3"
            Assert.Equal("3", a(2))
            Assert.Equal("0030", a.ToString())
            a.Length = 2
            Assert.Equal("00", a.ToString())
        End Sub
    End Class
End Namespace
