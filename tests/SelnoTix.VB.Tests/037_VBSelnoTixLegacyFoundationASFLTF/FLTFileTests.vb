Imports VB.SelnoTix.LegacyFoundation.ASFLTFileFoundation

Namespace LegacyFLTFile
    ' The .FLT text format: KEY;value lines and START.../END... sections.
    Public Class FLTFileTests
        Private Const Sample As String =
            "dep;EKCH" & vbLf &
            "DEST;KJFK" & vbLf &
            "ATCCALLSIGN;SAS901" & vbLf &
            "DOF;240304" & vbLf &
            "STD;1200" & vbLf &
            "STARTETOPS;" & vbLf &
            "BIKF;KEF;Keflavik;63.985;-22.605;-13;171;10020" & vbLf &
            "ENDETOPS;" & vbLf &
            "STARTETOPSCIRCLES;" & vbLf &
            "APT;TYPE;DIST;TIME" & vbLf &
            "BIKF;CustomDistance;420;60" & vbLf &
            "ENDETOPSCIRCLES;" & vbLf &
            "STARTSEOPSSEQ;" & vbLf &
            "bad;not a time" & vbLf &
            "ENDSEOPSSEQ;" & vbLf &
            "ATC;N0450F350 DCT"

        ' Keys and sections are read into the file's fields and lists.
        <Fact>
        Public Sub TextGivesKeysAndSections()
            Dim flt = New FLTFileReader().GetFLTFileFromString(Sample)
            Assert.Equal("EKCH", flt.ADEP)
            Assert.Equal("KJFK", flt.DEST)
            Assert.Equal("N0450F350 DCT", flt.ATCRoute)
            Dim apt = flt.ExOPSAirportList.Single()
            Assert.Equal("KEF", apt.IATACode)
            Assert.Equal(-22.605, apt.Longitude, 3)
            Assert.Equal("BIKF;KEF;Keflavik;63.985;-22.605;-13;171;10020", apt.ToFLTLine())
            Dim circle = flt.ETOPSCirclesList.Single()
            Assert.Equal("CustomDistance", circle.TypeOfCircle)
            Assert.Equal("420", circle.FlightDistance)
            Assert.Empty(flt.SingleEngineOpsSequences)
            Assert.Null(New FLTFileReader().GetFLTFileFromString(""))
        End Sub

        ' A single line is parsed into its item.
        <Fact>
        Public Sub SectionLinesBecomeItems()
            Dim flt As New FLTFile()
            flt.AddSingleEngineSequence("DRIFT;2024-03-04T10:00:00;2024-03-04T10:30:00;60;-20;61;-25")
            Assert.Equal(New Date(2024, 3, 4, 10, 30, 0), flt.SingleEngineOpsSequences.Single().ExitTime)
            flt.AddStandardAlternateATCRoute("KBOS;CO;DCT BOS;240;187.5")
            Assert.Equal(187.5, flt.StandardAlternateATCRouteList.Single().Distance)
            flt.AddFLTNextLeg("NEXTLEG;KJFK;EKCH")
            Assert.Equal("NEXTLEG;KJFK;EKCH", flt.FLTNextLegList.Single().ToFLTLine())
        End Sub

        ' The EROPS line and the crew id number and role lines go into their own fields, and the saver writes
        ' them so that they are read back.
        <Fact>
        Public Sub EropsAndCrewLinesAreReadAndWrittenBack()
            Dim flt = New FLTFileReader().GetFLTFileFromString("DEP;EKCH" & vbLf & "EROPS;0" & vbLf & "CREWIDNUMBERS;7;8" & vbLf & "CREWROLES;CP;FO")
            Assert.Equal({"0", "", "7;8", "CP;FO"}, {flt.EROPS, flt.IsEropsEtops, flt.CrewIdNumbers, flt.CrewRoles})
            flt.IsEropsEtops = "1"
            Dim back = New FLTFileReader().GetFLTFileFromString(New FLTFileSaver().GetFLTText(flt))
            Assert.Equal({"0", "1", "7;8", "CP;FO"}, {back.EROPS, back.IsEropsEtops, back.CrewIdNumbers, back.CrewRoles})
        End Sub

        ' The final fuel line goes into the final fuel and leaves the additional fuel as read; the saver
        ' writes it so that it is read back.
        <Fact>
        Public Sub FinalFuelLineIsReadAndWrittenBack()
            Dim flt = New FLTFileReader().GetFLTFileFromString("DEP;EKCH" & vbLf & "ADDITIONALFUEL;1500" & vbLf & "FINALFUEL;4200")
            Assert.Equal({"1500", "4200"}, {flt.AdditionalFuelInLbs, flt.FinalFuelInLbs})
            Dim back = New FLTFileReader().GetFLTFileFromString(New FLTFileSaver().GetFLTText(flt))
            Assert.Equal({"1500", "4200"}, {back.AdditionalFuelInLbs, back.FinalFuelInLbs})
        End Sub

        ' A file on disk is read; a missing path or file is reported.
        <Fact>
        Public Sub FileIsLoadedOrReported()
            Dim file = Path.GetTempFileName()
            IO.File.WriteAllText(file, Sample)
            Try
                Assert.Equal("KJFK", New FLTFileReader().LoadFLTFile(file).DEST)
            Finally
                IO.File.Delete(file)
            End Try
            Dim missing = Assert.Throws(Of ASFLTFileFoundationException)(Function() New FLTFileReader().LoadFLTFile(file))
            Assert.Equal("The FLT file " & file & " was not found.", missing.Message)
            Dim noPath = Assert.Throws(Of ASFLTFileFoundationException)(Function() New FLTFileReader().LoadFLTFile(""))
            Assert.IsType(Of ArgumentNullException)(noPath.InnerException)
        End Sub

        ' The identity key of the flight.
        <Fact>
        Public Sub IdentityKeyNeedsCallsignAndAirports()
            Dim flt = New FLTFileReader().GetFLTFileFromString(Sample)
            Assert.Equal("SAS901-240304-1200-EKCH-KJFK", flt.MagicStringWithTime())
            flt.ATCId = ""
            Assert.Equal("", flt.MagicStringWithTime())
        End Sub
    End Class
End Namespace
