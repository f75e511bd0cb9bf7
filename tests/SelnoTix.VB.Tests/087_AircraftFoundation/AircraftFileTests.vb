Imports System.Text
Imports AircraftFoundation

Namespace AircraftFoundationFile
    ' The binary aircraft .DAT file: 1000-byte configuration blocks read at fixed offsets.
    Public Class AircraftFileTests
        Private Shared Sub PutText(block As Byte(), offset As Integer, text As String)
            Encoding.ASCII.GetBytes(text).CopyTo(block, offset)
        End Sub

        Private Shared Sub PutSingle(block As Byte(), offset As Integer, value As Single)
            BitConverter.GetBytes(value).CopyTo(block, offset)
        End Sub

        Private Shared Function WriteFile(blocks As Byte()()) As String
            Dim dir = Path.Combine(Path.GetTempPath(), "acft-" & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(dir)
            Dim file = Path.Combine(dir, "TEST.DAT")
            IO.File.WriteAllBytes(file, blocks.SelectMany(Function(b) b).ToArray())
            ' The loader takes only paths holding a backslash (MONO_IOMAP maps it here).
            Return dir & "\TEST.DAT"
        End Function

        Private Shared Function Blocks() As Byte()()
            Dim b(10)() As Byte
            For i = 0 To 10
                b(i) = New Byte(999) {}
            Next
            PutText(b(0), 99, "TEST AIRCRAFT")
            PutText(b(0), 212, "OY-ABC")
            PutText(b(1), 9, "B738")
            For i = 1 To 3
                BitConverter.GetBytes(CShort(100 * i)).CopyTo(b(9), 99 + 30 * (i - 1))  ' block 10: FL 100, 200, 300
            Next
            Return b
        End Function

        ' The file gives configurations, names and the FL table.
        <Fact>
        Public Sub FileGivesConfigurationsNamesAndLevels()
            Dim acft As New clsAcft(WriteFile(Blocks()))
            Assert.Equal(11, acft.Configurations.Count)
            Assert.Equal(AcftConfType.ATC, acft.Configurations(2).Type)
            Assert.Equal("TEST AIRCRAFT", acft.Name)
            Assert.Equal("OY-ABC", acft.Tailnumber)
            Assert.Equal("B738", acft.GetACType())
            Assert.Equal(300, acft.MaxFL())
            Assert.False(acft.IsProp())
        End Sub

        ' A file whose last block is short still loads, that block as its last configuration.
        <Fact>
        Public Sub ShortLastBlockLoads()
            Dim b = Blocks().Take(10).ToArray()
            b(9) = b(9).Take(500).ToArray()
            Dim acft As New clsAcft(WriteFile(b))
            Assert.Equal(10, acft.Configurations.Count)
            Assert.Equal(300, acft.MaxFL())
        End Sub

        ' Validation names the first empty field.
        <Fact>
        Public Sub ValidationNamesFirstMissingField()
            Dim b = Blocks()
            Dim acft As New clsAcft(WriteFile(b))
            Assert.False(acft.Validate(1))
            Assert.Equal("Aircraft colour is missing", acft.ValidationError)
            PutText(b(1), 54, "WHITE")
            acft = New clsAcft(WriteFile(b))
            Assert.False(acft.Validate(1))
            Assert.Equal("Dinghie Capacity is missing", acft.ValidationError)
        End Sub

        ' Fuel is spread over the tanks in order, within their maximum.
        <Fact>
        Public Sub FuelFillsTanksInOrderWithinCapacity()
            Dim block = New Byte(999) {}
            PutText(block, 99, "LEFT")
            PutSingle(block, 109, 120.5F)
            PutSingle(block, 113, 1000)
            PutText(block, 129, "RIGHT")
            PutSingle(block, 139, 130.5F)
            PutSingle(block, 143, 500)
            Dim conf As New clsAcftConfiguration(block)
            Dim tanks = conf.GetFuelStations()
            Assert.Equal(2, tanks.Count)
            Assert.Equal(120.5, tanks(0).DistFromDatumCm)
            conf.TotalFuel = 1200
            Assert.Equal(1000.0, tanks(0).WeightKg)
            Assert.Equal(200.0, tanks(1).WeightKg)
            Assert.Throws(Of TotalFuelWeightExceededException)(Sub() conf.TotalFuel = 2000)
        End Sub

        ' A station's weight follows its pax: several removed at once, adults made children, and
        ' the pax cleared while the crew's weight stays.
        <Fact>
        Public Sub StationWeightFollowsPaxAndKeepsCrew()
            Dim station As New clsAcftStation(1, "ROW 1", 1000, AcftstationType.Passenger, 6, "")
            station.MaxCrew = 1
            station.AddCrew(1)
            station.UpdatePax(4)
            station.RemovePax(2)
            Assert.Equal(2, station.PaxNb())
            station.SetPaxCategory(PersonType.Child, 1)
            Assert.Equal(212.0 + 212 + 77, station.WeightKg)
            station.ClearPax()
            Assert.Equal(212.0, station.WeightKg)
            Assert.Equal(212000.0, station.MomentKgCm)
        End Sub

        ' Data files are found by name; decimals are written with a comma.
        <Fact>
        Public Sub DataFileNamesAndDecimals()
            Dim dat As New clsDatFile()
            Dim file = WriteFile(Blocks())
            Assert.Equal(file, dat.GetFilename(file))
            Assert.Equal(11000, dat.LoadByteArray(file).Length)
            Assert.Equal("3,25", dat.FormatDecimal("3.25"))
        End Sub

        ' Legacy exceptions carry their message; enums keep their codes.
        <Fact>
        Public Sub LegacyExceptionsAndEnums()
            Assert.Equal("too many", New TotalPaxExceededException("too many").Message)
            Assert.Equal(AcftConfType.General, AcftConfType.General)
            Assert.NotEqual(CInt(AcftConfType.Climb), CInt(AcftConfType.Cruise))
        End Sub
    End Class
End Namespace
