' Builds a load sheet PDF through LoadSheetPage and reads it back with PdfPig to check its text
' and where words sit on the page. Each test instance makes its own temp folder in the
' constructor, and Dispose deletes it together with every PDF written there. Create assembles the
' basic items, the mass items, one PAX distribution collection and a PNG diagram. It writes the
' PDF under the layout's name and returns page 1. Top gives a word's top edge, and PDF y grows
' upward, so a larger Top means higher on the page.
Imports System.Drawing
Imports SelnoTix.Utility.ASErrorHandling
Imports UglyToad.PdfPig
Imports VB.SelnoTix.Foundation.ASPDFCreator

Namespace LoadSheetTests
    ' The load manifest as 112's LoadSheetCreator fills it; the PDF is read back with PdfPig.
    Public Class LoadSheetPageTests
        Implements IDisposable

        ''' <summary>
        ''' The "N" format gives 32 hex digits without hyphens, so every instance writes into a
        ''' folder of its own.
        ''' </summary>
        Private ReadOnly m_Dir As String = Path.Combine(Path.GetTempPath(), "p077", Guid.NewGuid().ToString("N"))

        Public Sub New()
            Directory.CreateDirectory(m_Dir)
        End Sub

        ''' <summary>
        ''' A 200x120 bitmap filled light blue and saved as PNG.
        ''' </summary>
        Private Shared Function Diagram() As Stream
            Dim stream As New MemoryStream()
            Using picture As New Bitmap(200, 120)
                Using g = Graphics.FromImage(picture)
                    g.Clear(Color.LightBlue)
                End Using
                picture.Save(stream, Imaging.ImageFormat.Png)
            End Using
            ' Rewinding is needed because Save leaves the position at the end, and a reader
            ' starting there would get no image bytes.
            stream.Position = 0
            Return stream
        End Function

        Private Function Create(ByVal layout As String) As UglyToad.PdfPig.Content.Page
            ' The "Note" item sets no Location, so it keeps the enum's default, and
            ' ItemsArePlacedByDocumentPart expects it printed nowhere.
            Dim items As New List(Of LoadSheetBasicItem) From {
                New LoadSheetBasicItem With {.ItemID = "AcftID", .ItemValue = "OY-NWA B737", .UserFriendlyText = "Aircraft", .Location = MBDocumentPart.BODY},
                New LoadSheetBasicItem With {.ItemID = "Commander", .ItemValue = "HANSEN", .UserFriendlyText = "Commander", .Location = MBDocumentPart.FOOTER_LEFT},
                New LoadSheetBasicItem With {.ItemID = "Dispatcher", .ItemValue = "JENSEN", .UserFriendlyText = "Dispatcher", .Location = MBDocumentPart.FOOTER_RIGHT},
                New LoadSheetBasicItem With {.ItemID = "Note", .ItemValue = "UNPLACED", .UserFriendlyText = "Note"}}
            ' The DOM values 777, 888 and 999 appear nowhere else in the input, so the layout
            ' tests can tell which DOM fields were printed.
            Dim mass As New List(Of LoadSheetMassItem) From {
                New LoadSheetMassItem With {.ItemID = "DOM", .UserFriendlyText = "Dry Operating Mass", .ActualValue = "41234", .LmcValue = "777", .LimitValue = "888", .CgValue = "21.5", .CgLmcValue = "999"},
                New LoadSheetMassItem With {.ItemID = "TOM", .UserFriendlyText = "Take-off Mass", .ActualValue = "61500", .LmcValue = "61400", .LimitValue = "70000", .CgValue = "22.1", .CgLmcValue = "22.0"}}
            Dim pax As New LoadDistributionItemCollection With {.CollectionID = "PAX", .TotalAmount = "112", .TotalMass = "9520",
                .AllItems = New List(Of LoadDistributionItem) From {New LoadDistributionItem With {.ItemID = "OA", .Amount = "60", .MassValue = "5100"}}}
            ' The layout string names the file, so Create("0") and Create("1") write separate
            ' PDFs, and Create("") writes ".pdf".
            Dim file = Path.Combine(m_Dir, layout & ".pdf")
            Dim page As New LoadSheetPage(Diagram(), items, mass, New List(Of LoadDistributionItemCollection) From {pax}) With {
                .LisenceKey = String.Empty, .OutputFilePath = file, .LayoutVersion = layout}

            page.ProcessDocumentCreation()

            Dim doc = PdfDocument.Open(file)
            ' GetPage is 1-based.
            Return doc.GetPage(1)
        End Function

        Private Shared Function Top(ByVal page As UglyToad.PdfPig.Content.Page, ByVal word As String) As Double
            ' First throws if the word is absent, so a missing word fails the test instead of
            ' giving a position.
            Return page.GetWords().First(Function(w) w.Text = word).BoundingBox.Top
        End Function

        ' One A4 page with the title, the items, the load distribution and the mass table.
        <Fact>
        Public Sub LoadManifestIsWritten()
            Dim page = Create("")

            ' 595 points is the A4 width (210 mm at 72 points per inch, about 595.3), and
            ' precision 0 compares the rounded values.
            Assert.Equal(595.0, page.Width, 0)
            Assert.Contains("LOAD MANIFEST", page.Text)
            Assert.Contains("OY-NWA", page.Text)
            Assert.Contains("Totals:", page.Text)
            Assert.Contains("9520", page.Text)
            Assert.Contains("41234", page.Text)
            Assert.True(Top(page, "MANIFEST") > Top(page, "41234"))
        End Sub

        ' The default layout prints every mass value; layout "1" leaves the non-editable fields of DOM out.
        <Fact>
        Public Sub LayoutOneLeavesNonEditableFieldsOut()
            Dim full = Create("0")
            ' The DOM row differs between the two files; TOM's LMC value 61400 and DOM's CG value
            ' 21.5 still appear under layout "1".
            Dim crossed = Create("1")

            Assert.Contains("777", full.Text)
            Assert.Contains("999", full.Text)
            Assert.DoesNotContain("777", crossed.Text)
            Assert.DoesNotContain("999", crossed.Text)
            Assert.Contains("21.5", crossed.Text)
            Assert.Contains("61400", crossed.Text)
        End Sub

        ' Body items go to the table at the top, footer items below the mass table, unplaced items nowhere.
        <Fact>
        Public Sub ItemsArePlacedByDocumentPart()
            Dim page = Create("")

            ' Equal tops to one decimal place put the commander and dispatcher on the same line,
            ' below the mass table.
            Assert.True(Top(page, "OY-NWA") > Top(page, "41234"))
            Assert.True(Top(page, "HANSEN") < Top(page, "61500"))
            Assert.Equal(Top(page, "HANSEN"), Top(page, "JENSEN"), 1)
            Assert.DoesNotContain("UNPLACED", page.Text)
        End Sub

        ' Any failure comes back as ASPDFCreatorException with the cause inside.
        <Fact>
        Public Sub FailureIsWrapped()
            ' The diagram stream is Nothing and no layout or key is set, which makes creation
            ' fail.
            Dim page As New LoadSheetPage(Nothing, New List(Of LoadSheetBasicItem), New List(Of LoadSheetMassItem), New List(Of LoadDistributionItemCollection)) With {
                .OutputFilePath = Path.Combine(m_Dir, "x.pdf")}

            Dim ex = Assert.Throws(Of ASPDFCreatorException)(Sub() page.ProcessDocumentCreation())

            Assert.Equal(SeverityLevel.Error, ex.SeverityLevel)
            Assert.NotNull(ex.InnerException)
            ' The failed run leaves no output file behind.
            Assert.False(File.Exists(Path.Combine(m_Dir, "x.pdf")))
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' The recursive delete removes the folder even though it still holds the generated
            ' PDFs.
            Directory.Delete(m_Dir, True)
        End Sub
    End Class
End Namespace
