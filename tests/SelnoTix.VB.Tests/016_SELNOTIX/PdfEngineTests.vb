Imports System.Drawing
Imports UglyToad.PdfPig

Namespace PdfEngineTests
    ' The briefing-PDF engine on text, images and forms that the test makes; the PDFs are read back with PdfPig.
    ' Its database items (flight items, WX/NOTAM sections, airports and flights) are in DatabaseItemsTests.
    Public Class PdfEngineTests
        Implements IDisposable

        Private ReadOnly m_Dir As String = Path.Combine(Path.GetTempPath(), "p016", Guid.NewGuid().ToString("N"))

        Public Sub New()
            Directory.CreateDirectory(m_Dir)
        End Sub

        Private Shared Function PngBase64() As String
            Using picture As New Bitmap(40, 20), stream As New MemoryStream()
                Using g = Graphics.FromImage(picture)
                    g.Clear(Color.Navy)
                End Using
                picture.Save(stream, Imaging.ImageFormat.Png)
                Return Convert.ToBase64String(stream.ToArray())
            End Using
        End Function

        Private Shared Function Open(ByVal pdf As Byte()) As PdfDocument
            Return PdfDocument.Open(pdf)
        End Function

        ' PPS text with a bold code, box-drawing characters, the company logo code and a page
        ' break becomes a landscape PDF in the target folder; the box characters are drawn, not written.
        <Fact>
        Public Sub PpsTextBecomesPdf()
            Dim esc = ChrW(27)
            Dim text = "FLIGHT LOG " & esc & ChrW(1) & "NWL123" & esc & ChrW(255) & " EKCH-ENGM" & vbCrLf &
                       "**01 LOGO" & vbCrLf &
                       New String(ChrW(196), 20) & vbCrLf &
                       "**NEW**" & vbCrLf &
                       "TRIP FUEL 2340"

            Dim file As String
            Using engine As New SELNOTIX.ZALDEDORToPdf(text, "", PngBase64(), "", True)
                file = engine.CreatePdfFile(m_Dir)
            End Using

            Assert.StartsWith("PPS_To_PDF_", Path.GetFileName(file.Replace("\", "/")))
            Using doc = PdfDocument.Open(file.Replace("\", "/"))
                Assert.Equal(2, doc.NumberOfPages)
                Dim first = doc.GetPage(1)
                Assert.True(first.Width > first.Height)
                Assert.Contains("NWL123", first.Text)
                Assert.Contains("Bold", first.Letters.First(Function(l) l.Value = "N" AndAlso first.Text.Contains("NWL")).FontName)
                Assert.DoesNotContain(CStr(ChrW(196)), first.Text)
                Assert.NotEmpty(first.GetImages())
                Assert.Contains("2340", doc.GetPage(2).Text)
            End Using
        End Sub

        ' A watermark puts the "not valid" picture behind every page.
        <Fact>
        Public Sub WatermarkIsOnEveryPage()
            Dim file As String
            Using engine As New SELNOTIX.ZALDEDORToPdf("LINE ONE" & vbCrLf & "**NEW**" & vbCrLf & "LINE TWO", "", "", "", True, 0, True, True, True, True)
                file = engine.CreatePdfFile(m_Dir)
            End Using

            Using doc = PdfDocument.Open(file.Replace("\", "/"))
                Assert.All(doc.GetPages(), Sub(p) Assert.NotEmpty(p.GetImages()))
            End Using
        End Sub

        ' An unknown item gives the error note PDF naming the flight.
        <Fact>
        Public Sub ErrorNoteNamesTheFlight()
            Dim item As New SELNOTIX.AS_FltInfoPdf("NORDIC WINGS LTD", "NWL123", "20240520 1200", "17", "", "anna", 0)

            Using doc = Open(item.OutputByteArray())
                Dim text = doc.GetPage(1).Text
                Assert.Contains("MISSING", text)
                Assert.Contains("NWL123", text)
            End Using
        End Sub

        ' The full ICAO flight plan is written over the form template, field by field.
        <Fact>
        Public Sub FullIcaoFormIsFilledIn()
            Dim ht As New Hashtable
            For Each key In {"sATCAcco", "sATCAlt2", "sATCCap", "sATCColo", "sATCCover", "sATCDing", "sATCInfo", "sATCJack", "sATCRadi", "sATCRem", "sATCSurv", "sTOA", "sATCNum"}
                ht(key) = " "
            Next
            ht("sPPSName") = "NORDIC WINGS LTD" : ht("sSTD") = "20240520 1200" : ht("sDepAPT") = "EKCH" : ht("sDestAPT") = "ENGM"
            ht("sATCID") = "NWL123" : ht("sATCRule") = "I" : ht("sATCType") = "B738" : ht("sATCWake") = "M" : ht("sATCEqui") = "SDFGRWY"
            ht("sATCSSR") = "S" : ht("sATCDep") = "EKCH" : ht("sATCTime") = "1200" : ht("sATCSpeed") = "N0450" : ht("sATCFL") = "F350"
            ht("sATCRoute") = "DCT TOBIS DCT" : ht("sATCDest") = "ENGM" : ht("sATCEET") = "0105" : ht("sATCAlt1") = "ENGM"
            ht("sATCEndu") = "0300" : ht("sATCPers") = "120" : ht("sATCPIC") = "HANSEN"
            ht("sPdfTemplate") = "FullICAOATCForm_v2_0.pdf" : ht("sPdfTemplateFolder") = Path.GetDirectoryName(GetType(PdfEngineTests).Assembly.Location)

            Dim form As New SELNOTIX.AS_FltInfoPdf(True, "", ht)

            Using doc = Open(form.OutputByteArray())
                Assert.Equal(1, doc.NumberOfPages)
                Dim text = doc.GetPage(1).Text
                Assert.Contains("FLIGHT PLAN", text)
                Assert.Contains("TOBIS", text)
                Assert.Contains("HANSEN", text)
            End Using
        End Sub

        ' Text that does not fit continues on new pages, which are numbered "n of m" (adding the bookmark
        ' hands the pages so far to the document); a bookmark leads to the first page, an existing PDF adds
        ' its page, and the half-size copy puts two pages on each sheet.
        <Fact>
        Public Sub ToolkitBreaksNumbersAndMergesPages()
            Dim doc As New SELNOTIX.AS_PdfDoc()
            doc.PageNumbering = True
            doc.PageNumberingLabel = "Page "
            doc.AllowCopy = False
            Dim lines = String.Join(vbCrLf, Enumerable.Range(1, 90).Select(Function(i) "NOTAM LINE " & i))
            doc.AddNoteTextArea_PgBreakHandled(lines, ceTe.DynamicPDF.TextAlign.Left, ceTe.DynamicPDF.Font.Courier, ceTe.DynamicPDF.CmykColor.Black, 10)
            doc.AddBookmark("NOTAMs")
            doc.AddPageFromExistingPDFFile(Path.Combine(Path.GetDirectoryName(GetType(PdfEngineTests).Assembly.Location), "FullFAAATCForm.pdf"))

            Dim pdf = doc.dpfDocAsByteArray()
            Dim half = doc.dpfDocAsByteArray(True)

            Using read = Open(pdf)
                Assert.Equal(3, read.NumberOfPages)
                Assert.Contains("NOTAMLINE90", read.GetPage(2).Text.Replace(" ", ""))
                Assert.Contains("Page1of2", read.GetPage(1).Text.Replace(" ", ""))
                Assert.Contains("FAA", read.GetPage(3).Text)
                Dim marks As Outline.Bookmarks = Nothing
                Assert.True(read.TryGetBookmarks(marks))
                Assert.Equal("NOTAMs", marks.Roots.Single().Title)
            End Using
            Using read = Open(half)
                Assert.Equal(2, read.NumberOfPages)
                Assert.True(read.GetPage(1).Width > read.GetPage(1).Height)
            End Using
        End Sub

        ' Text helpers and the picture scale for a target height.
        <Fact>
        Public Sub TextAndPictureHelpers()
            Assert.Equal("Flight Log", SELNOTIX.TextFxs.FlightInfoItemAsClearText("1"))
            Assert.Equal("42", SELNOTIX.TextFxs.ExtractQueryStringValue("brief.aspx?a=1&fid=42", "fid"))
            Dim picture = Path.Combine(m_Dir, "logo.png")
            Using bmp As New Bitmap(300, 150)
                bmp.Save(picture, Imaging.ImageFormat.Png)
            End Using
            Dim dpi As Single
            Using saved As New Bitmap(picture)
                dpi = saved.VerticalResolution
            End Using
            Using sizer As New SELNOTIX.GraphicsDimensioner()
                sizer.SourceFilePath = picture
                ' 150 pixels at dpi are 150 / dpi inches; one inch is wanted.
                Assert.Equal(dpi / 150, sizer.GetScaleForTargetDimensions(2.54F), 3)
            End Using
        End Sub

        ' A new page before any content, then an imported page: the drawn page stays ahead of the imported one.
        <Fact>
        Public Sub DrawnPageIsKeptBeforeAnImportedPage()
            Dim doc As New SELNOTIX.AS_PdfDoc()
            doc.NewPage()
            doc.AddNoteTextArea_PgBreakHandled("COVER", ceTe.DynamicPDF.TextAlign.Left, ceTe.DynamicPDF.Font.Courier, ceTe.DynamicPDF.CmykColor.Black, 10)
            doc.AddPageFromExistingPDFFile(Path.Combine(Path.GetDirectoryName(GetType(PdfEngineTests).Assembly.Location), "FullFAAATCForm.pdf"))
            Using read = Open(doc.dpfDocAsByteArray())
                Assert.Equal(2, read.NumberOfPages)
                Assert.Contains("COVER", read.GetPage(1).Text)
                Assert.Contains("FAA", read.GetPage(2).Text)
            End Using
        End Sub

        ' Runs of line breaks in a filed message become one and a leading one goes, an empty text stays
        ' empty; the query-string helpers take the pair with the exact name.
        <Fact>
        Public Sub MessageBreaksAndQueryStringPairs()
            Assert.Equal("A" & vbCrLf & "B", SELNOTIX.FlightPlanning.Flight.RemoveAnyExtraLnBreaksEtc(vbLf & "A" & vbCrLf & vbCrLf & vbCrLf & vbCrLf & vbCrLf & "B"))
            Assert.Equal("", SELNOTIX.FlightPlanning.Flight.RemoveAnyExtraLnBreaksEtc(""))
            Assert.Equal("5", SELNOTIX.TextFxs.ExtractQueryStringValue("p.aspx?xid=1&id=5", "id"))
            Assert.Equal("p.aspx?xid=1&id=9", SELNOTIX.TextFxs.ReplaceQueryStringValue("p.aspx?xid=1&id=5", "id", "9"))
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Directory.Delete(m_Dir, True)
        End Sub
    End Class
End Namespace
