' Round-trips route and recalc data through RecalcRoute by writing a file, reading it back both
' from the file and from its text, and comparing field by field. Doubles are compared to six
' decimals, which the written text must keep. Each file gets a unique temporary name and is
' deleted in Finally.
Namespace LegacyRecalc
    ' The positional route and recalc files written for and read back from PPS.
    Public Class RecalcRouteTests
        <Fact>
        Public Sub RouteFileRoundTripsThePoints()
            Dim route As New RecalcRoute()
            route.RoutePoints.Add(New RoutePoint With {.ID = 1, .Ident = "EKCH", .FL = 0, .LAT = 55.6181, .LON = 12.6561, .LegNAME = "DCT", .MORA = 25, .FrequencyDec = 112.3})
            ' The negative latitude checks that the sign survives; MORA and frequency are left
            ' unset on this point.
            route.RoutePoints.Add(New RoutePoint With {.ID = 2, .Ident = "NOA", .FL = 350, .LAT = -0.25, .LON = 10.5, .FuelUsed = 1234.5, .LegNAME = "UL620"})
            Dim file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".rte")
            Try
                route.WriteRouteFile(file)
                Dim back As New RecalcRoute()
                back.ReadRouteFile(file)
                Assert.Equal(2, back.RoutePoints.Count)
                Dim p1 = back.RoutePoints(0), p2 = back.RoutePoints(1)
                Assert.Equal("EKCH", p1.Ident)
                Assert.Equal(55.6181, p1.LAT, 6)
                Assert.Equal(112.3, p1.FrequencyDec, 6)
                Assert.Equal(25, p1.MORA)
                Assert.Equal("NOA", p2.Ident)
                Assert.Equal(350S, p2.FL)
                Assert.Equal(-0.25, p2.LAT, 6)
                Assert.Equal(1234.5, p2.FuelUsed, 6)
                Assert.Equal("UL620", p2.LegNAME)

                Dim fromText As New RecalcRoute()
                ' LoadRouteData parses the same text without a file, so both entry points are
                ' checked against one written file.
                fromText.LoadRouteData(IO.File.ReadAllText(file))
                Assert.Equal("NOA", fromText.RoutePoints(1).Ident)
            Finally
                IO.File.Delete(file)
            End Try
        End Sub

        <Fact>
        Public Sub RouteFileOfAnotherVersionIsRefused()
            Dim route As New RecalcRoute()
            ' A version header other than the one the writer emits must make LoadRouteData throw
            ' instead of reading the points.
            Assert.Throws(Of Exception)(Sub() route.LoadRouteData("VER001" & vbCrLf & "1,""A"""))
        End Sub

        <Fact>
        Public Sub RecalcFileRoundTripsHeaderAirportsAndAtc()
            ' Fuel and TripFuel carry fractions, while FL and RWYLength come back as Short, so the
            ' round trip checks both kinds of number.
            Dim flight As New RecalcRoute With {.ATCIdent = "SLX123", .PPSName = "ACME", .Acft = "B738", .Route = "EKCH-ENGM", .FL = 350, .Fuel = 5200.5, .pax = 120, .STD = "1230", .TripFuel = 3100.25, .FuelPolicy = "STD"}
            flight.Crew(0) = "JD"
            ' Crew slot 0 and MiscVar slot 15 check that array fields keep their positions.
            flight.MiscVar(15) = "last"
            flight.DEP = New RecalcInfoAirport With {.Ident = "EKCH", .LAT = 55.6181, .LON = 12.6561, .ELEV = 17, .RWYLength = 3600}
            ' DEST's NM is checked only on the copy loaded from text.
            flight.DEST = New RecalcInfoAirport With {.Ident = "ENGM", .NM = 325, .LAT = 60.1939, .LON = 11.1004}
            ' One ATC entry, compared after reading back by its ATCData.
            flight.ATCValues(0) = New ATC With {.c = "7", .ATCData = "SLX123-IS"}
            Dim file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".rcl")
            Try
                flight.WriteRecalcFile(file)
                Dim back As New RecalcRoute()
                back.ReadRecalcFile(file)
                Assert.Equal("SLX123", back.ATCIdent)
                Assert.Equal("EKCH-ENGM", back.Route)
                Assert.Equal(350S, back.FL)
                Assert.Equal(5200.5, back.Fuel, 6)
                Assert.Equal(3100.25, back.TripFuel, 6)
                Assert.Equal("JD", back.Crew(0))
                Assert.Equal("last", back.MiscVar(15))
                Assert.Equal("EKCH", back.DEP.Ident)
                Assert.Equal(3600S, back.DEP.RWYLength)
                Assert.Equal(60.1939, back.DEST.LAT, 6)
                Assert.Equal("SLX123-IS", back.ATCValues(0).ATCData)

                Dim fromText As New RecalcRoute()
                fromText.LoadRecalcData(IO.File.ReadAllText(file))
                Assert.Equal(325, fromText.DEST.NM)
            Finally
                IO.File.Delete(file)
            End Try
        End Sub

        ' A text field that looks numeric keeps its dot, and a decimal comes back at its value, not ten times it.
        <Fact>
        Public Sub RecalcHeaderKeepsTextAndDecimals()
            ' 12.30 must keep its dot and trailing zero, and 65000.5 must come back as 65000.5,
            ' not 650005.
            Dim flight As New RecalcRoute With {.STD = "12.30", .ActTOW = 65000.5, .FuelPolicy = "STD"}
            Dim file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".rcl")
            Try
                flight.WriteRecalcFile(file)
                Dim back As New RecalcRoute()
                back.LoadRecalcData(IO.File.ReadAllText(file))
                Assert.Equal("12.30", back.STD)
                Assert.Equal(65000.5, back.ActTOW, 6)
            Finally
                IO.File.Delete(file)
            End Try
        End Sub
    End Class
End Namespace
