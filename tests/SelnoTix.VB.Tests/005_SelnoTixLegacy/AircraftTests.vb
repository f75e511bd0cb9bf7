' Tests the aircraft data reader against files and records built byte by byte, so each expected
' value can be traced to the bytes written. Short integers and single-precision weights go in
' through BitConverter in the machine's byte order. The first test writes a whole thirteen-record
' file to a fresh temporary folder and deletes the folder afterwards. The other two tests hand a
' single 1000-byte record straight to clsAcftConfiguration.
Imports System.Text

Namespace LegacyAircraft
    ' The .ac6 aircraft file (1000-byte records) and the mass-and-balance configuration.
    Public Class AircraftTests
        Private Shared Sub PutShort(record As Byte(), offset As Integer, value As Short)
            BitConverter.GetBytes(value).CopyTo(record, offset)
        End Sub

        Private Shared Sub PutSingle(record As Byte(), offset As Integer, value As Single)
            BitConverter.GetBytes(value).CopyTo(record, offset)
        End Sub

        ' Records are read from <acft>.ac6 in the assets dir; names, pax, FL list and cruise speed come from them.
        <Fact>
        Public Sub Ac6FileGivesConfigurationsPaxAndCruiseSpeed()
            ' Thirteen zero-filled 1000-byte records; record 3 is left blank, and the last
            ' assertion expects asking for its name to throw.
            Dim records(12)() As Byte
            For i = 0 To 12
                records(i) = New Byte(999) {}
            Next
            records(0)(131) = AscW("K"c)                           ' record 1: weights in kg
            Encoding.ASCII.GetBytes("BUSINESS").CopyTo(records(3), 36)  ' record 4
            Encoding.ASCII.GetBytes("ECONOMY").CopyTo(records(4), 36)   ' record 5
            ' Passenger station 1 sits at offset 107 and station 2 is 44 bytes further on, so 10
            ' plus 20 gives the 30 seats GetMaxPax should report.
            PutShort(records(4), 107, 10)                            ' record 5: pax stations 1 and 2
            PutShort(records(4), 107 + 44, 20)
            ' Flight levels are 30 bytes apart and speeds 40 bytes apart, so level i pairs with
            ' speed i.
            For i = 0 To 2
                PutShort(records(9), 99 + i * 30, CShort(100 * (i + 1)))   ' record 10: FL 100, 200, 300
                PutShort(records(11), 99 + i * 40, CShort(300 + 50 * i))   ' record 12: speeds 300, 350, 400
            Next
            Dim dir = Path.Combine(Path.GetTempPath(), "ac6-" & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(dir)
            Try
                File.WriteAllBytes(Path.Combine(dir, "TEST.ac6"), records.SelectMany(Function(r) r).ToArray())
                Dim acft As New clsAcftData()
                acft.Load("1", "TEST", dir)

                ' There is one configuration per record, numbered from 1, so BUSINESS in
                ' records(3) is number 4 and ECONOMY in records(4) is number 5.
                Assert.Equal(13, acft.Configurations.Count)
                Assert.Equal(clsAcftData.AcftWeithtUnit.KG, acft.GetAcftWeithtUnit())
                Assert.Equal("BUSINESS", acft.GetConfigNameByNumber(4))
                Assert.Equal(5, acft.GetConfigNumberByName("ECONOMY"))
                Assert.Equal(30, acft.GetMaxPax("ECONOMY"))
                Assert.Equal(300, acft.GetFlList()(3))
                ' 250 lies midway between FL200 and FL300 and should get the FL300 speed, 400. 220
                ' is nearer FL200 and should get 350.
                Assert.Equal(400, acft.GetCruiseSpeed(250))
                Assert.Equal(350, acft.GetCruiseSpeed(220))
                Assert.Throws(Of Exception)(Function() acft.GetConfigNameByNumber(3))
            Finally
                Directory.Delete(dir, True)
            End Try
        End Sub

        ' Total fuel is spread over the tanks in order; more than they hold is refused.
        <Fact>
        Public Sub TotalFuelFillsTanksInOrderAndRefusesOverCapacity()
            Dim record(999) As Byte
            ' Two fuel stations 30 bytes apart, each a name followed by two singles: MAIN holds
            ' 500 with factor 120, and AUX holds 300 with factor 150.
            Encoding.ASCII.GetBytes("MAIN").CopyTo(record, 99)
            PutSingle(record, 109, 500)
            PutSingle(record, 113, 120)
            Encoding.ASCII.GetBytes("AUX").CopyTo(record, 129)
            PutSingle(record, 139, 300)
            PutSingle(record, 143, 150)
            Dim conf As New clsAcftConfiguration(record)
            Dim tanks = conf.GetFuelStations()
            Assert.Equal({"MAIN", "AUX"}, tanks.Select(Function(t) t.StationName).ToArray())
            Assert.Equal(800, conf.MaxFuel)

            ' 650 fills MAIN to its 500 first and leaves 150 for AUX, so the moment sum is 500x120
            ' + 150x150 = 82500, checked to three decimals.
            conf.TotalFuel = 650
            Assert.Equal({500.0, 150.0}, tanks.Select(Function(t) t.WeightKg).ToArray())
            Assert.Equal(650.0, conf.GetTotalFuel())
            Assert.Equal(500 * 120 + 150 * 150, tanks.Sum(Function(t) t.MomentKgCm), 3)

            ' 801 is one over the 500 + 300 capacity. The test expects both refusals to leave the
            ' earlier 650 in place.
            Assert.Throws(Of TotalFuelWeightExceededException)(Sub() conf.TotalFuel = 801)
            conf.MinReqFuel = 100
            Assert.Throws(Of TotalFuelWeightLessThanMinReqException)(Sub() conf.TotalFuel = 50)
            Assert.Equal(650.0, conf.GetTotalFuel())
        End Sub

        ' A passenger total is placed exactly, by letter priority and by number priority with blank
        ' priorities beside a numbered one, and each station weighs its own passengers only.
        <Fact>
        Public Sub PaxTotalIsPlacedExactlyByPriority()
            ' Four passenger stations 44 bytes apart, each with 3 seats and a priority letter from
            ' A to D in the byte six past the seat count.
            Dim record(999) As Byte
            For i = 0 To 3
                PutShort(record, 107 + i * 44, 3)
                record(113 + i * 44) = CByte(AscW("A"c) + i)
            Next
            Dim letters As New clsAcftConfiguration(record)
            Dim stations = letters.GetPaxStations()
            letters.TotalPax = 7
            Assert.Equal(7, stations.Sum(Function(s) s.PaxNb()))
            For Each station In stations
                Assert.Equal(station.PaxList.Sum(Function(p) p.Weight), station.WeightKg, 6)
            Next

            record(113) = AscW("1"c) : record(113 + 44) = 0 : record(113 + 88) = 0 : record(113 + 132) = 0
            Dim numbers As New clsAcftConfiguration(record)
            numbers.TotalPax = 7
            ' 7 fills the priority-1 station (3), then the blank station beside it (3), then 1
            ' into the next blank one, leaving the last station empty.
            Assert.Equal({3, 3, 1, 0}, numbers.GetPaxStations().Select(Function(s) s.PaxNb()).ToArray())
        End Sub
    End Class
End Namespace
