Imports System.Data
Imports System.Drawing
Imports Microsoft.Win32
Imports SelnoTix.VB.Tests.SqlServerStandIn
Imports UglyToad.PdfPig

Namespace PdfEngineTests
    ' The briefing engine's database items against the SQL Server stand-in: one database made from 016's
    ' Schema.sql (tables and procedures) stands for DrasaVia, AS_DB, ASDataTrans, PLANNINGAPP and SELNOTIX_WEB,
    ' whose connection strings are the machine's server strings (HKLM SOFTWARE\SELNOTIX\ServerStrings).
    Public Class DatabaseItemsTests
        Private Const PPS As String = "NORDIC WINGS LTD"
        Private Shared ReadOnly s_Database As New Lazy(Of String)(AddressOf CreateDatabase)

        Private Shared Function Png(ByVal width As Integer) As Byte()
            Using picture As New Bitmap(width, 20), stream As New MemoryStream()
                Using g = Graphics.FromImage(picture)
                    g.Clear(Color.Navy)
                End Using
                picture.Save(stream, Imaging.ImageFormat.Png)
                Return stream.ToArray()
            End Using
        End Function

        Private Shared Function CreateDatabase() As String
            Dim db = SqlServer.NewDatabase("Briefing", "016_SELNOTIX/src/Schema.sql")
            Dim airport = "INSERT INTO APTUPD (ICAO, IATA, NAME, VAR, ELEV, RUNW, LAT, LON) VALUES (@ICAO, @IATA, @Name, 3, @Elev, 3, 55.6, 12.6)"
            SqlServer.Execute(db, airport, "@ICAO", "EKCH", "@IATA", "CPH", "@Name", "KASTRUP", "@Elev", 17)
            SqlServer.Execute(db, airport, "@ICAO", "ENGM", "@IATA", "OSL", "@Name", "GARDERMOEN", "@Elev", 681)
            SqlServer.Execute(db, airport, "@ICAO", "ESSA", "@IATA", "ARN", "@Name", "ARLANDA", "@Elev", 137)
            For Each rwy In {"22L/04R", "12/30", "22R/04L"}
                SqlServer.Execute(db, "INSERT INTO APTRWY (ICAO, RWY) VALUES ('EKCH', @Rwy)", "@Rwy", rwy)
            Next
            SqlServer.Execute(db, "INSERT INTO EXTRA (ICAO, COUNTRY) VALUES ('EKCH', 'DENMARK')")
            SqlServer.Execute(db, "INSERT INTO METAR (ICAO, TEXT) VALUES ('EKCH', @Text)", "@Text", "EKCH 201150Z 24012KT 9999 FEW030 12/06 Q1015")
            SqlServer.Execute(db, "INSERT INTO TAF (ICAO, TEXT) VALUES ('EKCH', @Text)", "@Text", "TAF EKCH 201100Z 2012/2112 24012KT 9999 SCT030")
            SqlServer.Execute(db, "INSERT INTO QCodeDescription (QCode, Description) VALUES ('MR', 'Runway')")
            SqlServer.Execute(db, "INSERT INTO FlightLogs (ID, FlightLogID, PPSName, DepApt, DestApt, SchTimeDep, CurAlternApt, CurFIR, MinFL, MaxFL, ATCID, ATCRule, ATCEET, ATCFL, ATCRoute, ATCPIC, PDFTemplateFolder) " &
                              "VALUES (17, 'NWL123', @PPS, 'EKCH', 'ENGM', '20240520 1200', 'ESSAENGX', 'EKDKENOR', '050', '370', 'NWL123', 'I', '0105', 'F350', 'DCT TOBIS DCT', 'HANSEN', @Templates)",
                              "@PPS", PPS, "@Templates", Path.GetDirectoryName(GetType(DatabaseItemsTests).Assembly.Location))
            SqlServer.Execute(db, "INSERT INTO FlightLogPdf (FlightIDInt, LogTextPDF) VALUES (17, @Text)", "@Text", "FLIGHT LOG NWL123 EKCH-ENGM" & vbCrLf & "**01 LOGO" & vbCrLf & "**NEW**" & vbCrLf & "TRIP FUEL 2340")
            SqlServer.Execute(db, "INSERT INTO FlightLogPdf (FlightIDInt, LogTextPDF) VALUES (18, '**01 LOGO')")
            Dim logo = "INSERT INTO FlightLogLogo (PPSName, Uploaded, FlightLogLogoFile) VALUES (@PPS, @Uploaded, @Logo)"
            SqlServer.Execute(db, logo, "@PPS", PPS, "@Uploaded", New DateTime(2024, 5, 1), "@Logo", Png(37))
            SqlServer.Execute(db, logo, "@PPS", PPS, "@Uploaded", New DateTime(2023, 5, 1), "@Logo", Png(11))
            SqlServer.Execute(db, "INSERT INTO AmexsyFlight (PPSName, FlightLogId, SchTimeDep, EOBT, CTOT) VALUES (@PPS, 'NWL123', '20240520 1200', '1150', '1210')", "@PPS", PPS)
            SqlServer.Execute(db, "INSERT INTO NOTAM (ID, ICAO, TEXT, QCODE) VALUES ('A0001/24', 'EKCH', 'A0001/24 RWY 12/30 CLSD', 'QMRLC')")
            ' flight 20, whose AMEXSY flight log id is its ATC id and the last ten characters of its name: two filed messages
            SqlServer.Execute(db, "INSERT INTO FlightLogs (ID, FlightLogID, PPSName, DepApt, DestApt, SchTimeDep, ATCID) VALUES (20, 'NWL7892405201200', @PPS, 'EKCH', 'ENGM', '20240520 1200', 'NWL789')", "@PPS", PPS)
            Dim message = "INSERT INTO AmexsyFplMsg (PPSName, FlightLogId, SchTimeDep, ADEP, DEST, Received, text) VALUES (@PPS, 'NWL7892405201200', '20240520 1200', 'EKCH', 'ENGM', @Received, @Text)"
            SqlServer.Execute(db, message, "@PPS", PPS, "@Received", New DateTime(2024, 5, 20, 9, 0, 0), "@Text", "(FPL-NWL789-IN" & vbLf & vbLf & "-EKCH1200-ENGM0105)")
            SqlServer.Execute(db, message, "@PPS", PPS, "@Received", New DateTime(2024, 5, 20, 11, 0, 0), "@Text", "(DLA-NWL789-EKCH1230-ENGM)")
            Return db
        End Function

        Private Shared Sub UseBriefingDatabase()
            Dim connection = SqlServer.ConnectionString(s_Database.Value)
            Using strings = Registry.LocalMachine.CreateSubKey("SOFTWARE\SELNOTIX\ServerStrings")
                For Each name In {"CONNECT_DRASAVIA", "CONNECT_AS_DB", "CONNECT_ASDATATRANS", "CONNECT_PLANNINGAPP", "CONNECT_SELNOTIX_WEB"}
                    strings.SetValue(name, connection)
                Next
            End Using
        End Sub

        ' The flight-log item of a flight: its PPS text from as_WebCB_GetPdfLogTxt and, for the logo code,
        ' the company's latest logo from as_WebCB_GetFlightLogLogo.
        <Fact>
        Public Sub FlightLogItemComesFromTheDatabase()
            UseBriefingDatabase()
            Dim item As New SELNOTIX.AS_FltInfoPdf_WinDB(PPS, "NWL123", "20240520 1200", "17", "", "", "")

            Using doc = PdfDocument.Open(item.OutputByteArray())
                Assert.Equal(2, doc.NumberOfPages)
                Assert.Contains("NWL123", doc.GetPage(1).Text)
                Assert.Equal(37, doc.GetPage(1).GetImages().Single().WidthInSamples)
                Assert.Contains("2340", doc.GetPage(2).Text)
            End Using
        End Sub

        ' A flight without log text says so in the PDF, and a company without a logo gets the no-image mark.
        <Fact>
        Public Sub MissingLogTextAndLogoAreShown()
            UseBriefingDatabase()
            Dim noText As New SELNOTIX.AS_FltInfoPdf_WinDB("OTHER AIR", "OTH1", "20240520 1200", "19", "", "", "")
            Dim noLogo As New SELNOTIX.AS_FltInfoPdf_WinDB("OTHER AIR", "OTH1", "20240520 1200", "18", "", "", "")

            Using doc = PdfDocument.Open(noText.OutputByteArray())
                Assert.Contains("Nothingreadfromdatabase", doc.GetPage(1).Text.Replace(" ", ""))
            End Using
            Using doc = PdfDocument.Open(noLogo.OutputByteArray())
                Assert.NotEqual(37, doc.GetPage(1).GetImages().Single().WidthInSamples)
            End Using
        End Sub

        ' The full ICAO flight plan of a flight is filled in from its flight-log row.
        <Fact>
        Public Sub FullAtcItemComesFromTheFlightLog()
            UseBriefingDatabase()
            Dim item As New SELNOTIX.AS_FltInfoPdf_WinDB(PPS, "NWL123", "20240520 1200", "17", "")

            Using doc = PdfDocument.Open(item.OutputByteArray())
                Dim text = doc.GetPage(1).Text
                Assert.Contains("TOBIS", text)
                Assert.Contains("HANSEN", text)
            End Using
        End Sub

        ' The WX and NOTAM items of a flight list its airports (departure, destination, alternates) with their
        ' reports and NOTAMs, or that there are none; an ad hoc flight's WX item lists the airports it names.
        <Fact>
        Public Sub WxAndNotamItemsListTheFlightsAirports()
            UseBriefingDatabase()
            Dim wx As New SELNOTIX.AS_FltInfoPdf_WinDB(PPS, "NWL123", "20240520 1200", "17", "", "")
            Dim notams As New SELNOTIX.AS_FltInfoPdf_WinDB(PPS, "NWL123", "20240520 1200", "17", False, False, "")
            Dim adHoc As New SELNOTIX.AS_FltInfoPdf_WinDB(PPS, "ADHOC1", "ENGM", "20240520 1200", "EKCH", "####", "", "050", "370")

            Dim wxText = PdfText(wx)
            Assert.Contains("WXBriefingforflightNWL123", wxText)
            Assert.Contains("Q1015", wxText)
            Assert.Contains("ENGM-OSL-GARDERMOEN", wxText)
            Assert.Contains("ESSA-ARN-ARLANDA", wxText)
            Assert.Contains("NoSA,FCorFTfound", wxText)
            Dim notamText = PdfText(notams)
            Assert.Contains("A0001/24RWY12/30CLSD", notamText)
            Assert.Contains("[Runway]", notamText)
            Assert.Contains("ENGM-OSL-GARDERMOEN", notamText)
            Assert.Contains("NorelevantNOTAMsfound", notamText)
            Assert.Matches("ADHOC1.*ENGM-OSL-GARDERMOEN.*Q1015", PdfText(adHoc))
        End Sub

        ' The messages item of a flight holds its filed flight-plan messages in the order received. No constructor
        ' makes a messages item, so the test's item sets its type as the constructors of AS_FltInfoPdf_WinDB set theirs.
        <Fact>
        Public Sub MessagesItemHoldsTheFlightsFiledMessages()
            UseBriefingDatabase()
            Dim text = PdfText(New MessagesItem(PPS, "NWL7892405201200", "20240520 1200", "20"))

            Assert.Contains("MessagesforflightNWL7892405201200", text)
            Assert.Contains("(FPL-NWL789-IN-EKCH1200-ENGM0105)(DLA-NWL789-EKCH1230-ENGM)", text)
        End Sub

        Private Class MessagesItem
            Inherits SELNOTIX.AS_FltInfoPdf

            Public Sub New(ByVal sPPSName As String, ByVal sFltName As String, ByVal sSTD As String, ByVal sFltIDInt As String)
                g_oFlightInfoDoc = New SELNOTIX.AS_PdfDoc()
                g_sFlightLogID = sFltName
                g_enCBInfType = ItemTypes.Messages
                g_sFlightIDInts = sFltIDInt
                g_sPPSName = sPPSName
                g_sSTD = sSTD
                GetDataNeeded()
                CreateItemType()
            End Sub
        End Class

        Private Shared Function PdfText(ByVal item As SELNOTIX.AS_FltInfoPdf) As String
            Using doc = PdfDocument.Open(item.OutputByteArray())
                Return String.Join("", doc.GetPages().Select(Function(p) p.Text)).Replace(" ", "")
            End Using
        End Function

        ' A flight's airports with name, elevation, runways and country, its alternates (four letters each,
        ' an unknown one kept with placeholders), FIRs and levels; an IATA code is turned into ICAO; the AMEXSY
        ' EOBT and CTOT are appended to the flight label.
        <Fact>
        Public Sub FlightAndAirportsComeFromTheDatabase()
            UseBriefingDatabase()
            Dim flight As New SELNOTIX.FlightPlanning.Flight(17)

            Assert.Equal("KASTRUP", flight.DepartureAirport.Name)
            Assert.Equal(17, flight.DepartureAirport.Elev)
            Assert.Equal("12/30  22L/04R  22R/04L", flight.DepartureAirport.RWYList)
            Assert.Equal("DENMARK", flight.DepartureAirport.Country)
            Assert.Equal("GARDERMOEN", flight.DestinationAirport.Name)
            Assert.Equal(New Object() {"ESSA", "ENGX"}, flight.AlternateAirportICAOs.ToArray())
            Dim unknown = flight.AlternateAirports.Cast(Of SELNOTIX.FlightPlanning.Airport)().Last()
            Assert.Equal("[No name found]", unknown.Name)
            Assert.Equal("[No RWY found]", unknown.RWYList)
            Assert.Equal("EKDKENOR", flight.FIRs)
            Assert.Equal("370", flight.MaxFL)

            Assert.Equal("EKCH", New SELNOTIX.FlightPlanning.Airport("cph").ICAO)
            Assert.Equal("", SELNOTIX.FlightPlanning.Airport.IATA2ICAO("XXX"))
            Assert.Equal("   EOBT 1150   CTOT 1210", SELNOTIX.TextFxs.GetAnyAmexsyTimesInfoToAppendToFltLbl(PPS, "NWL123", "20240520 1200"))
            Assert.Equal("", SELNOTIX.TextFxs.GetAnyAmexsyTimesInfoToAppendToFltLbl(PPS, "NWL123", "20240521 1200"))
            Assert.Null(New SELNOTIX.FlightPlanning.Flight(999).DepartureAirport)
        End Sub

        ' An airport's METAR and TAF are written under its heading, an airport without reports says so, and
        ' NOTAMs get the description of their Q code from as_WebCB_GetQCodeDescriptions.
        <Fact>
        Public Sub WeatherAndNotamSections()
            UseBriefingDatabase()
            Dim doc As New SELNOTIX.AS_PdfDoc()

            Dim wx = doc.AddWXByAptType(SELNOTIX.AS_PdfDoc.SectionHeadingType.DepartureAirport, New SELNOTIX.FlightPlanning.Airport("EKCH"))
            Assert.Contains("SA   EKCH 201150Z", wx)
            Assert.Contains("FC   TAF EKCH", wx)
            Assert.DoesNotContain("FT   ", wx)
            Assert.Contains("No SA, FC or FT found", doc.AddWXByAptType(SELNOTIX.AS_PdfDoc.SectionHeadingType.DestinationAirport, New SELNOTIX.FlightPlanning.Airport("ENGM")))

            Dim notams As New DataTable
            For Each column In {"ID", "Location", "Text", "QCode"}
                notams.Columns.Add(column)
            Next
            notams.Rows.Add("1", "EKCH", "A0001/24 RWY 12/30 CLSD", "QMRLC")
            notams.Rows.Add("2", "EKCH", "A0002/24 TWY B CLSD", "QMXLC")
            Dim text = doc.AddNOTAMsByAptType(SELNOTIX.AS_PdfDoc.SectionHeadingType.DepartureAirport, New SELNOTIX.FlightPlanning.Airport("EKCH"), notams.Select())
            Assert.Contains(New String(" "c, 72) & "[Runway]" & vbCrLf & "A0001/24 RWY 12/30 CLSD", text)
            Assert.Contains("[No abbreviation for QMX]" & vbCrLf & "A0002/24", text)

            Using read = PdfDocument.Open(doc.dpfDocAsByteArray())
                Dim pdfText = String.Join("", read.GetPages().Select(Function(p) p.Text)).Replace(" ", "")
                Assert.Contains("Q1015", pdfText)
                Assert.Contains("A0001/24RWY12/30CLSD", pdfText)
            End Using
        End Sub
    End Class
End Namespace
