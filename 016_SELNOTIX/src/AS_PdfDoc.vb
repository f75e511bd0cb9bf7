' Builds PDF briefing documents with the DynamicPDF library and draws the result to a file,
' stream, byte array or database record. The content it lays out includes text, airport and FIR
' headings, weather reports, NOTAM lists, box-drawing glyphs, images and flight-plan form fields.
' Layout uses a cursor: g_sgOnLnXPt and g_sgOnPgYPt hold the current point in points. Each element
' queues its height in g_sgAdvanceVertical, and the next StartNewLn adds it to Y before that
' element checks whether it still fits above g_sgColHPt. Drawing goes to oPageToAdd, which is
' created by CreateNewPage and parked in g_PagesToBeAdded when full; after construction from a
' MergeDocument it goes to that document's first page until a page break ends merge mode.
' PrepareDocForOutput must run before output: it parks the open page, adds page numbers if enabled
' and moves parked pages into the Document, and each output member and the Pages property call it
' first.
Imports System.Data.SqlClient
Imports ceTe.DynamicPDF
Imports ceTe.DynamicPDF.Merger
Imports SELNOTIX.FlightPlanning

Partial Public Class AS_PdfDoc

    ''' <summary>
    ''' Paper format and orientation are read only by CreateNewPage, so changing them affects pages
    ''' created afterwards, not the page currently open.
    ''' </summary>
    Private g_PaperFormat As PaperFormats = PaperFormats.A4
    Private g_PageOrientation As PageOrientations = PageOrientations.Portrait

    ''' <summary>
    ''' Creates an empty Document with blank creator, author and title; no page exists until a
    ''' drawing call or NewPage makes one through CreateNewPage.
    ''' </summary>
    Public Sub New()
        _oDoc = New Document
        _oDoc.Creator = ""
        _oDoc.Author = ""
        _oDoc.Title = ""
    End Sub

    ''' <summary>
    ''' Sets up the same empty Document as the parameterless constructor.
    ''' </summary>
    Public Sub New(ByVal _sPPSName As String)
        _oDoc = New Document
        _oDoc.Creator = ""
        _oDoc.Author = ""
        _oDoc.Title = ""
    End Sub

    ''' <summary>
    ''' Initialize with an existing DynamicPDF MergeDoc, so new pages will be added to existing pages.
    ''' </summary>
    ''' <param name="MergeDoc">The existing Dynamic PDF Merge Document to be extended with new material.</param>
    ''' <remarks>Working against an existing document requires that the <paramref name="MergeDoc"/> Document is set initially; this is different from operating with a "virgin" Document,
    ''' where the "current page" will be assigned at runtime dynamically.</remarks>
    Public Sub New(ByRef MergeDoc As Merger.MergeDocument)
        ' From here on, drawing goes to the merge document's first page, so it must already hold
        ' at least one page or Pages(0) fails. Line width and column height keep their
        ' field-initializer values until some call creates a new page.
        _oDoc = MergeDoc
        g_oExistingMergeDocWorkPg = _oDoc.Pages(0)
        g_boWorkingOnExistingMergeDocPgInsteadOfNewPageToAdd = True
    End Sub

    ''' <summary>
    ''' Q-code descriptions are loaded on the first GetQCodeDescription call and kept for the life
    ''' of this object.
    ''' </summary>
    Private g_boQCodeDescriptionsLoaded As Boolean = False
    Private g_hasQCodeDescriptions As Hashtable = Nothing

    ''' <summary>
    ''' Margins are in centimetres; the *MarginPt properties convert them with c_dCm2Pt, so 0.9 cm
    ''' becomes 25.515 pt.
    ''' </summary>
    Private g_sgMargLeft As Single = 0.9
    Private g_sgMargRight As Single = 0.9
    Private g_sgMargTop As Single = 0.9
    Private g_sgMargBottom As Single = 0.9

    ''' <summary>
    ''' Points per centimetre, close to 72 / 2.54. The page sizes below are in centimetres and SetPg
    ''' multiplies them by this factor, e.g. 20.9 × 28.35 = 592.515 pt for the A4 portrait width.
    ''' </summary>
    Const c_dCm2Pt As Double = 28.35
    Const c_sgPgWA4Por As Single = 20.9
    Const c_sgPgHA4Por As Single = 29.65
    Const c_sgPgWA4Lan As Double = 29.65
    Const c_sgPgHA4Lan As Double = 20.9
    Const c_sgPgWLetPor As Single = 21.59
    Const c_sgPgHLetPor As Single = 27.94
    Const c_sgPgWLetLan As Double = 27.94
    Const c_sgPgHLetLan As Double = 21.59

    Private g_sgPgWPt As Single = 592.515 'A4 portrait: 20.9 cm * 28.35 pt/cm
    Private g_sgPgHPt As Single = 840.5775 'A4 portrait: 29.65 cm * 28.35 pt/cm
    ''' <summary>
    ''' Initial values only; CreateNewPage recomputes both from the page size and margins. These
    ''' initializers give 567 pt (20.9 − 0.9 cm) and 789.5475 pt (29.65 − 1.8 cm), which stay in
    ''' force while drawing on a merge page before any new page is created.
    ''' </summary>
    Private g_sgLnWPt As Single = (c_sgPgWA4Por - g_sgMargLeft) * c_dCm2Pt
    Private g_sgColHPt As Single = (c_sgPgHA4Por - (g_sgMargTop + g_sgMargBottom)) * c_dCm2Pt
    ''' <summary>
    ''' Counts CreateNewPage calls.
    ''' </summary>
    Private g_iPgCtr As Int32 = 0
    ''' <summary>
    ''' Cursor in points within the text column. Y grows downward from 0 at the top of the column to
    ''' g_sgColHPt, and X runs from 0 to g_sgLnWPt.
    ''' </summary>
    Private g_sgOnPgYPt As Single = 0
    Private g_sgOnLnXPt As Single = 0
    ''' <summary>
    ''' Height measured by the last FitTextAreaOnPg or FitIndentedTextAreaOnPg call, without any
    ''' extra reserved height. The section-heading methods reuse it when they redraw a heading on a
    ''' fresh page.
    ''' </summary>
    Private g_sgTextAreaHeightRequired As Single
    ''' <summary>
    ''' Height of the element just drawn; the next StartNewLn adds it to Y and zeroes it. Deferring
    ''' the move lets callers keep writing on the same line before dropping down.
    ''' </summary>
    Private g_sgAdvanceVertical As Single
    ''' <summary>
    ''' Page currently being drawn. It is Nothing after a fit routine closes a full page, so the
    ''' next drawing call creates a new one; CreateNewPage parks a non-Nothing page in
    ''' g_PagesToBeAdded before replacing it.
    ''' </summary>
    Private oPageToAdd As ceTe.DynamicPDF.Page
    ''' <summary>
    ''' Finished pages in order, keyed "Page n" with n the count plus one at insertion.
    ''' AddPagesToDoc moves them into the Document and clears the collection, so keys restart
    ''' without clashing.
    ''' </summary>
    Private g_PagesToBeAdded As New Collection

    Private g_sPPSName As String
    Private g_boOmitAdeqAptNOTAM As Boolean
    Private g_sOmitNOTAMwInEffectFromTimeOlderThanDays As String
    Private g_boOmitSpecifiedIndivNOTAMs As Boolean
    Private g_boOmitSpecifiedQCodeNOTAMs As Boolean
    Private g_boOmitFIRNOTAMsExceptAandB As Boolean
    Private g_boHideFIRNOTAMs As Boolean

    ''' <summary>
    ''' Document that all output is drawn from; in merge mode it holds the MergeDocument passed to
    ''' the constructor.
    ''' </summary>
    Private _oDoc As Document
    Private _oMergeDoc As Merger.MergeDocument

    Private g_sTempStr As String

    Private g_boLinksToExcludedNOTAMs As Boolean

    ''' <summary>
    ''' True while drawing targets g_oExistingMergeDocWorkPg instead of oPageToAdd. Any page break
    ''' clears it for good, and while it is set AddPagesToDoc adds nothing to the Document.
    ''' </summary>
    Private g_boWorkingOnExistingMergeDocPgInsteadOfNewPageToAdd As Boolean
    Private g_oExistingMergeDocWorkPg As Page

    Private g_oDocHalfSzPgs As AS_PdfDoc

#Region "ENUMS"
    ''' <summary>
    ''' Report kinds whose two-letter names AddWXReportTextAreas_PgBreakHandled prints as the prefix
    ''' before each weather report.
    ''' </summary>
    Private Enum WXReportType
        SA
        FC
        FT
    End Enum

    ''' <summary>
    ''' Chooses the label in the 100 pt left column of an airport section heading. In flight-group
    ''' mode every type except AdequateAirport is shown as a flight group airport.
    ''' </summary>
    Public Enum SectionHeadingType
        DepartureAirport
        DestinationAirport
        AlternateAirport
        AdequateAirport
        FIR
        FlightGroup
        EROPSAltApt
    End Enum

    ''' <summary>
    ''' Fill colour for BoxDraw_AddBox: Black, LightShade, MediumShade and DarkShade map to black,
    ''' light grey, grey and dark grey, and None draws nothing.
    ''' </summary>
    Public Enum BoxDrawGrayScale
        Black
        LightShade
        MediumShade
        DarkShade
        None
    End Enum

    ''' <summary>
    ''' Helvetica10pt text is drawn 2 pt lower than HelveticaBold12pt, so the smaller font sits on
    ''' the same 14 pt heading bar.
    ''' </summary>
    Public Enum MainHeadingFontStyle
        HelveticaBold12pt = 0
        Helvetica10pt = 1
    End Enum

    Public Enum PaperFormats
        A4
        Letter
    End Enum

    Public Enum PageOrientations
        Portrait
        Landscape
    End Enum

    ''' <summary>
    ''' Public font and alignment choices, translated into DynamicPDF fonts and alignments by
    ''' GetDpfFont and GetDpfAlign.
    ''' </summary>
    Public Enum dpfFontNames
        Helvetica
        HelveticaBold
        Courier
        CourierBold
    End Enum

    Public Enum dpfAlignOptions
        Left
        Right
        Center
    End Enum
#End Region

#Region "PROPERTIES"
    ''' <summary>
    ''' The three permission properties share one StandardSecurity object. Each setter changes it
    ''' and reassigns it to the Document, so the first change attaches it.
    ''' </summary>
    Private g_oSecurity As New StandardSecurity
    Private g_bPageNumbering As Boolean
    Private g_sPageNumberingLabel As String
    Private g_sEndOfInformationLeadLabelText As String
    Public Property AllowPrint() As Boolean
        Get
            Return g_oSecurity.AllowPrint
        End Get
        Set(ByVal value As Boolean)
            g_oSecurity.AllowPrint = value
            _oDoc.Security = g_oSecurity
        End Set
    End Property
    Public Property AllowEdit() As Boolean
        Get
            Return g_oSecurity.AllowEdit
        End Get
        Set(ByVal value As Boolean)
            g_oSecurity.AllowEdit = value
            _oDoc.Security = g_oSecurity
        End Set
    End Property
    Public Property AllowCopy() As Boolean
        Get
            Return g_oSecurity.AllowCopy
        End Get
        Set(ByVal value As Boolean)
            g_oSecurity.AllowCopy = value
            _oDoc.Security = g_oSecurity
        End Set
    End Property
    Private g_boFlightGroup As Boolean
    Public Property FlightGroup() As Boolean
        Get
            Return g_boFlightGroup
        End Get
        Set(ByVal value As Boolean)
            g_boFlightGroup = value
        End Set
    End Property
    ''' <summary>
    ''' Reading Pages runs PrepareDocForOutput, which closes the open page and moves all parked
    ''' pages into the Document; any later drawing starts on a new page.
    ''' </summary>
    Public ReadOnly Property Pages As PageList
        Get
            PrepareDocForOutput()
            Return _oDoc.Pages
        End Get
    End Property
    ''' <summary> Make the Dynamic PDF Document available for outside use. In some occasions, the <paramref name="boDocPagesHalfSized"/> argument is set.</summary>
    ''' <param name="boDocPagesHalfSized"> Enforces return of a document where the internal pages have been half-sized, two per new page.</param>
    ''' <param name="sBookMark">The Airport ICAO code to be used as Bookmark on the first page of the half-sized document.</param>
    ''' <value> Standard or half-sized Dynamic PDF document to be stored or presented.</value>
    ''' <returns> Access to the Doc object in this AS_PdfDoc encapsulation. </returns>
    Public Property DynPdfDoc(Optional ByVal boDocPagesHalfSized As Boolean = False, Optional ByVal sBookMark As String = "") As Document
        Get
            ' The half-size variant draws the prepared Document into a stream and rebuilds it at
            ' two pages per sheet, so it is a separate Document and changes made to it do not
            ' reach _oDoc.
            PrepareDocForOutput()
            If boDocPagesHalfSized = False Then
                Return _oDoc
            Else
                Return DynPdfDocHalfPgSz(sBookMark)
            End If
        End Get
        Set(ByVal value As Document)
            ' Pages still parked in g_PagesToBeAdded go into the new Document at the next
            ' PrepareDocForOutput. Security settings stay on the old Document until a permission
            ' property is set again.
            _oDoc = value
        End Set
    End Property
    Public Property PaperFormat() As PaperFormats
        Get
            Return g_PaperFormat
        End Get
        Set(ByVal strPaperFormat As PaperFormats)
            g_PaperFormat = strPaperFormat
        End Set
    End Property
    Public Property PageOrientation() As PageOrientations
        Get
            Return g_PageOrientation
        End Get
        Set(ByVal strPageOrientation As PageOrientations)
            g_PageOrientation = strPageOrientation
        End Set
    End Property

    ''' <summary>
    ''' Width of the page size last chosen by SetPg, converted back to centimetres. Before any new
    ''' page it reflects A4 portrait: 592.515 / 28.35 = 20.9.
    ''' </summary>
    Public ReadOnly Property PageWidthCm As Single
        Get
            Return g_sgPgWPt / c_dCm2Pt
        End Get
    End Property
    Public ReadOnly Property PageHeightCm As Single
        Get
            Return g_sgPgHPt / c_dCm2Pt
        End Get
    End Property

    ''' <summary>
    ''' Margins are in centimetres and affect only pages created after the change, through SetPg and
    ''' CreateNewPage.
    ''' </summary>
    Public Property PageTopMargin() As Single
        Get
            Return g_sgMargTop
        End Get
        Set(ByVal sgTopMargin As Single)
            g_sgMargTop = sgTopMargin
        End Set
    End Property
    Public Property PageBottomMargin() As Single
        Get
            Return g_sgMargBottom
        End Get
        Set(ByVal sgBottomMargin As Single)
            g_sgMargBottom = sgBottomMargin
        End Set
    End Property
    Public Property PageLeftMargin() As Single
        Get
            Return g_sgMargLeft
        End Get
        Set(ByVal sgLeftMargin As Single)
            g_sgMargLeft = sgLeftMargin
        End Set
    End Property
    Public Property PageRightMargin() As Single
        Get
            Return g_sgMargRight
        End Get
        Set(ByVal sgRightMargin As Single)
            g_sgMargRight = sgRightMargin
        End Set
    End Property
    ''' <summary>
    ''' When True, PrepareDocForOutput stamps "label n of m" on each parked page, and CreateNewPage
    ''' shortens the column by 8 pt to leave room for it.
    ''' </summary>
    Public Property PageNumbering() As Boolean
        Get
            Return g_bPageNumbering
        End Get
        Set(ByVal value As Boolean)
            g_bPageNumbering = value
        End Set
    End Property
    Public Property PageNumberingLabel() As String
        Get
            Return g_sPageNumberingLabel
        End Get
        Set(ByVal value As String)
            g_sPageNumberingLabel = value
        End Set
    End Property
    ''' <summary>
    ''' Text placed before the numbering label on the last page only.
    ''' </summary>
    Public Property EndOfInformationLeadLabel() As String
        Get
            Return g_sEndOfInformationLeadLabelText
        End Get
        Set(ByVal value As String)
            g_sEndOfInformationLeadLabelText = value
        End Set
    End Property
    ''' <summary>
    ''' When True, AddLink draws link text in blue and adds a clickable URL action; otherwise the
    ''' text is black and underlined, with no action.
    ''' </summary>
    Public Property LinksToExcludedNOTAMs() As Boolean
        Get
            Return g_boLinksToExcludedNOTAMs
        End Get
        Set(ByVal value As Boolean)
            g_boLinksToExcludedNOTAMs = value
        End Set
    End Property

    ''' <summary>
    ''' Counts parked pages plus the open page, if there is one. After PrepareDocForOutput has moved
    ''' the parked pages into the Document and no page is open, it returns 0.
    ''' </summary>
    Public ReadOnly Property PageCount As Int16
        Get
            If oPageToAdd Is Nothing Then
                Return g_PagesToBeAdded.Count
            Else
                Return g_PagesToBeAdded.Count + 1
            End If
        End Get
    End Property
    ''' <summary>
    ''' Exposes the layout cursor so callers can position elements or step back, in the way
    ''' AddCBInfoPackBoxToFrontPage does internally.
    ''' </summary>
    Public Property YPosOnPgInPt As Single
        Get
            Return g_sgOnPgYPt
        End Get
        Set(ByVal value As Single)
            g_sgOnPgYPt = value
        End Set
    End Property
    Public Property XPosOnLnInPt As Single
        Get
            Return g_sgOnLnXPt
        End Get
        Set(ByVal value As Single)
            g_sgOnLnXPt = value
        End Set
    End Property

    Private g_dFontSzPt As Double = 11
    Public Property FontSzInPt As Double
        Get
            Return g_dFontSzPt
        End Get
        Set(ByVal value As Double)
            g_dFontSzPt = value
        End Set
    End Property
    ''' <summary>
    ''' Fixed-pitch character width for box glyphs, computed once when the object is built: 11 / (20
    ''' / 12) = 6.6 pt. It does not follow later FontSzInPt changes, while
    ''' CharWidthPt_ForPPSTextFormat recomputes from the current size.
    ''' </summary>
    Private g_dChrW As Double = g_dFontSzPt / (20 / 12)
    ''' <summary>
    ''' Width per character, used to advance X after each box glyph and to size shading boxes: 6.0
    ''' pt at 10 pt, 6.6 pt at 11 pt.
    ''' </summary>
    Public ReadOnly Property CharWidthPt_ForPPSTextFormat() As Double
        Get
            Return g_dFontSzPt / (20 / 12)
        End Get
    End Property
    ''' <summary>
    ''' Percent of the font size by which shading boxes and vertical strokes reach above and below a
    ''' character cell, and percent of the character width for horizontal strokes, so neighbouring
    ''' glyphs join. At 11 pt this is 0.99 pt vertically and 0.462 pt sideways.
    ''' </summary>
    Private g_sgChrHPercentageOverlap_ForPPSTextFormat As Single = 9
    Private g_sgChrWPercentageOverlap_ForPPSTextFormat As Single = 7

    ''' <summary>
    ''' Margins in points, used for page setup and column sizing; 0.9 cm gives 25.515 pt.
    ''' </summary>
    Private ReadOnly Property PageTopMarginPt As Single
        Get
            Return g_sgMargTop * c_dCm2Pt
        End Get
    End Property

    Private ReadOnly Property PageBottomMarginPt As Single
        Get
            Return g_sgMargBottom * c_dCm2Pt
        End Get
    End Property

    Private ReadOnly Property PageLeftMarginPt As Single
        Get
            Return g_sgMargLeft * c_dCm2Pt
        End Get
    End Property

    Private ReadOnly Property PageRightMarginPt As Single
        Get
            Return g_sgMargRight * c_dCm2Pt
        End Get
    End Property
#End Region

#Region "OUTPUT"
    ''' <summary>
    ''' Installs a Document template so the background image appears behind every page, including
    ''' pages added later. The embedded bitmap resource is re-encoded as PNG into a memory stream
    ''' for DynamicPDF.
    ''' </summary>
    Public Sub AddWatermark()

        Dim oTemplate As New Template
        _oDoc.Template = oTemplate

        Dim oStream As New System.IO.MemoryStream

        My.Resources.NotValidForOperationalUse.Save(oStream, System.Drawing.Imaging.ImageFormat.Png)

        oTemplate.Elements.Add(New PageElements.BackgroundImage(oStream))

    End Sub

    ''' <summary>
    ''' Order matters. The open page is parked first so numbering counts it, and numbering runs
    ''' before AddPagesToDoc empties the collection. Each call numbers only the pages parked since
    ''' the previous call, so the "n of m" total covers just those pages.
    ''' </summary>
    Public Sub PrepareDocForOutput()
        If oPageToAdd IsNot Nothing Then
            g_PagesToBeAdded.Add(oPageToAdd, "Page " & g_PagesToBeAdded.Count + 1)
        End If
        oPageToAdd = Nothing
        If g_bPageNumbering Then
            AddPageNumbering(g_sPageNumberingLabel, g_sEndOfInformationLeadLabelText)
        End If
        AddPagesToDoc()
    End Sub

    ''' <summary> Draws the Dynamic PDF Document to a PDF-file.</summary>
    ''' <param name="sFilePath"> Defines the path of the PDF-file target.</param>
    Public Sub DrawToFile(ByVal sFilePath As String)

        PrepareDocForOutput()
        _oDoc.Draw(sFilePath)

    End Sub

    ''' <summary> Draws the Standard or half-sized Dynamic PDF Document to a System.IO.Stream.</summary>
    ''' <param name="boDocPagesHalfSized"> (Optional) Enforces return of the half-sized document.</param>
    ''' <returns> System.IO.MemoryStream with the drawn document.</returns>
    Public Function dpfDocAsStream(Optional ByVal boDocPagesHalfSized As Boolean = False) As System.IO.Stream
        ' Returns a new MemoryStream holding the drawn PDF; the caller owns it and disposes it.
        PrepareDocForOutput()
        Dim oStream As New System.IO.MemoryStream

        If boDocPagesHalfSized = False Then
            _oDoc.Draw(oStream)
        Else
            DynPdfDocHalfPgSz("").Draw(oStream)
        End If

        Return oStream

    End Function

    ''' <summary> Draws the Standard or half-sized Dynamic PDF Document, returning its contents as a Byte Array.</summary>
    ''' <param name="boDocPagesHalfSized"> (Optional) Enforces return of the half-sized document.</param>
    ''' <returns> The drawn document as bytes.</returns>
    Public Function dpfDocAsByteArray(Optional ByVal boDocPagesHalfSized As Boolean = False) As Byte()
        PrepareDocForOutput()
        If boDocPagesHalfSized = False Then
            Return _oDoc.Draw()
        Else
            Return DynPdfDocHalfPgSz("").Draw()
        End If

    End Function

    ''' <summary>
    ''' Draws the prepared Document into memory and passes the bytes to a stored procedure, together
    ''' with a GUID parameter and any extra parameters. Returns True only when ExecuteNonQuery
    ''' completes. An execution error is caught and returns False, while connection or drawing
    ''' errors still propagate.
    ''' </summary>
    Public Function DrawToDataBase(ByVal sPdfBLOBGUID As String, ByVal sSPParamName_PdfBLOBGUID As String,
                                   ByVal db As SelnoTix.Legacy.DataBases, ByVal sStoredProcedureName As String,
                                   ByVal sSPParamName_PdfBLOB As String, Optional ByVal cspSPParams As SqlParameterCollection = Nothing) As Boolean

        Dim boInsertNewDBRecordDone As Boolean = False

        PrepareDocForOutput()

        Using stmFileToDB As New System.IO.MemoryStream

            _oDoc.Draw(stmFileToDB)

            Dim byteBuffer() As Byte
            ' Writing to the MemoryStream leaves its position at the end;
            ' ConvertStreamToByteBuffer rewinds it before copying.
            byteBuffer = Me.ConvertStreamToByteBuffer(stmFileToDB)

            ' write byte buffer to database
            Dim sstoredproc As String = sStoredProcedureName

            Using conn As New SqlClient.SqlConnection(SelnoTix.Legacy.DataBase.SqlConnStr(db))
                Using cmnd As New SqlCommand
                    With cmnd
                        .CommandText = sstoredproc
                        .Connection = conn
                        .CommandType = CommandType.StoredProcedure
                        .Parameters.AddWithValue(sSPParamName_PdfBLOBGUID, sPdfBLOBGUID)
                        ' Sent as SqlDbType.Image, sized to the whole buffer.
                        .Parameters.Add(sSPParamName_PdfBLOB, SqlDbType.Image, byteBuffer.Length).Value = byteBuffer
                        If Not IsNothing(cspSPParams) Then
                            For Each sqlp As SqlParameter In cspSPParams
                                ' A SqlParameter can belong to one SqlParameterCollection at a
                                ' time, so each one is cloned before it is added; the original
                                ' stays in the caller's collection.
                                .Parameters.Add(CType(CType(sqlp, System.ICloneable).Clone(), SqlParameter))
                            Next
                        End If
                    End With
                    Using adp As New SqlClient.SqlDataAdapter
                        adp.SelectCommand = cmnd
                        ' The connection is opened outside the Try, so a connection failure throws
                        ' to the caller instead of returning False.
                        conn.Open()
                        Try
                            cmnd.ExecuteNonQuery()
                            boInsertNewDBRecordDone = True
                        Catch ex As Exception
                            Return False
                        End Try
                    End Using
                End Using
            End Using

        End Using

        Return boInsertNewDBRecordDone

    End Function

    ''' <summary>
    ''' Produces the same bytes DrawToDataBase would store, without touching the database.
    ''' </summary>
    Public Function TESTDrawToDataBase() As Byte()

        'GENERATE A BINARY STREAM CONTAINING A TEST PDF FOR USE IN TEST RUN

        Dim by As Byte()

        PrepareDocForOutput()

        Using stmTestFileToDB As New System.IO.MemoryStream

            _oDoc.Draw(stmTestFileToDB)

            by = Me.ConvertStreamToByteBuffer(stmTestFileToDB)

        End Using

        Return by

    End Function

    ''' <summary>
    ''' Copies the whole stream into a byte array. A seekable stream is rewound first; without that,
    ''' a stream just written by Draw would be read from its end and yield no bytes. A non-seekable
    ''' stream is read from its current position.
    ''' </summary>
    Public Function ConvertStreamToByteBuffer(ByVal theStream As System.IO.Stream) As Byte()

        If theStream.Position > 0 And theStream.CanSeek Then
            theStream.Position = 0
        End If

        Dim theByte As Integer
        Dim theMemoryStream As New System.IO.MemoryStream
        theByte = theStream.ReadByte()
        ' ReadByte returns -1 at the end of the stream.
        While theByte <> -1
            theMemoryStream.WriteByte(CType(theByte, Byte))
            theByte = theStream.ReadByte()
        End While
        Return theMemoryStream.ToArray()
    End Function
#End Region

#Region "PageNumbering"

    ''' <summary>
    ''' Puts a right-aligned 8 pt bold label on each parked page; with lead text "Page ", page 2 of
    ''' 3 reads "Page 2 of 3". Only pages still in g_PagesToBeAdded are numbered, not pages already
    ''' moved into the Document.
    ''' </summary>
    Public Sub AddPageNumbering(Optional ByVal sPageNumberingLeadLabelText As String = "", Optional ByVal sEndOfInformationLeadLabelText As String = "")
        Dim iCount As Int16
        Dim iTotalNoOfPgs As Int16 = g_PagesToBeAdded.Count

        ' The label sits 5 pt below the bottom of the text column. This overwrites the cursor Y.
        g_sgOnPgYPt = g_sgColHPt + 5

        For Each dpPg As Page In g_PagesToBeAdded

            iCount += 1

            ' Pages before the last get the plain label; the last page also carries the
            ' end-of-information text in front of it.
            If iCount < iTotalNoOfPgs Then
                AddPageNumberingTextArea(sPageNumberingLeadLabelText & iCount.ToString & " of " & iTotalNoOfPgs, dpPg)
            Else
                AddPageNumberingTextArea(sEndOfInformationLeadLabelText & sPageNumberingLeadLabelText & iCount.ToString & " of " & iTotalNoOfPgs, dpPg)
            End If

        Next

    End Sub

#End Region

#Region "MainHeading"
    ''' <summary>
    ''' Draws a 14 pt gray bar across the full line width at the top of the column (Y 0), whatever
    ''' the cursor position; AddMainHeadingTextPart writes on top of it. A page is created first
    ''' unless drawing on a merge page.
    ''' </summary>
    Public Sub AddMainHeadingBackgroundBeam()

        If g_boWorkingOnExistingMergeDocPgInsteadOfNewPageToAdd = False Then
            If oPageToAdd Is Nothing Then
                oPageToAdd = CreateNewPage()
            End If
        End If

        Dim label1 As New PageElements.Rectangle(
        0, 0, g_sgLnWPt, 14, CmykColor.Gainsboro, CmykColor.Gainsboro)

        If g_boWorkingOnExistingMergeDocPgInsteadOfNewPageToAdd = False Then
            oPageToAdd.Elements.Add(label1)
        Else
            g_oExistingMergeDocWorkPg.Elements.Add(label1)
        End If

    End Sub

    ''' <summary>
    ''' Draws a gray filled rectangle at absolute coordinates in points, independent of the cursor.
    ''' </summary>
    Public Sub AddShadedRectangle(ByVal dXPt As Double, ByVal dYPt As Double, ByVal dWPt As Double, ByVal dHPt As Double)

        If g_boWorkingOnExistingMergeDocPgInsteadOfNewPageToAdd = False Then
            If oPageToAdd Is Nothing Then
                oPageToAdd = CreateNewPage()
            End If
        End If

        Dim label1 As New PageElements.Rectangle(
        dXPt, dYPt, dWPt, dHPt, CmykColor.Gainsboro, CmykColor.Gainsboro)

        If g_boWorkingOnExistingMergeDocPgInsteadOfNewPageToAdd = False Then
            oPageToAdd.Elements.Add(label1)
        Else
            g_oExistingMergeDocWorkPg.Elements.Add(label1)
        End If

    End Sub

    ''' <summary>
    ''' Appends heading text on the current line after earlier parts and wraps onto further 14 pt
    ''' lines, each with its own gray bar. Each pass tries the text in the space left on the line,
    ''' one font-size line high; whatever does not fit becomes the text of the next pass, at full
    ''' width.
    ''' </summary>
    Public Sub AddMainHeadingTextPart(ByVal sText As String, ByVal FontStyle As MainHeadingFontStyle)

        If g_boWorkingOnExistingMergeDocPgInsteadOfNewPageToAdd = False Then
            If oPageToAdd Is Nothing Then
                oPageToAdd = CreateNewPage()
            End If
        End If

        Dim oFont As Font = Font.Helvetica
        Dim sgFontSz As Single
        Dim sgStartUpDplYPos As Integer = 0

        Select Case FontStyle
            Case MainHeadingFontStyle.HelveticaBold12pt
                oFont = Font.HelveticaBold
                sgFontSz = 12
            Case MainHeadingFontStyle.Helvetica10pt
                oFont = Font.Helvetica
                sgFontSz = 10
                sgStartUpDplYPos = 2
        End Select

        ' Space left on the current line, e.g. 541.485 − 200 = 341.485 pt after 200 pt of earlier
        ' parts on an A4 portrait page.
        Dim rltvTextAreaWidth As Single = g_sgLnWPt - g_sgOnLnXPt
        Dim boTextAddedInFull As Boolean = False

        While boTextAddedInFull = False

            Dim theArea As New PageElements.TextArea(
            sText, g_sgOnLnXPt, g_sgOnPgYPt, rltvTextAreaWidth, sgFontSz, oFont, sgFontSz)

            ' The whole text fits, so it is redrawn in an area exactly as wide as the text plus 1
            ' pt, letting the next part start right after it.
            If theArea.HasOverflowText = False Then

                Dim sgTextmaxWidth As Single = oFont.GetTextWidth(sText, sgFontSz) + 1

                Dim textarea1 As New PageElements.TextArea(
                sText, g_sgOnLnXPt, g_sgOnPgYPt + sgStartUpDplYPos, sgTextmaxWidth, sgFontSz, oFont, sgFontSz)

                If g_boWorkingOnExistingMergeDocPgInsteadOfNewPageToAdd = False Then
                    oPageToAdd.Elements.Add(textarea1)
                Else
                    g_oExistingMergeDocWorkPg.Elements.Add(textarea1)
                End If

                g_sgOnLnXPt += sgTextmaxWidth

                ' Once X reaches the line width, the next part starts on a new 14 pt heading line.
                If g_sgOnLnXPt >= g_sgLnWPt Then
                    g_sgOnLnXPt = 0
                    g_sgOnPgYPt += 14
                End If
                boTextAddedInFull = True

            Else

                ' Overflow: the part that fits is drawn in the remaining space, the cursor moves
                ' to the start of the next heading line, a gray bar is drawn there, and the
                ' overflow text goes into the next pass.
                Dim textarea As New PageElements.TextArea(
                sText, g_sgOnLnXPt, g_sgOnPgYPt + sgStartUpDplYPos, rltvTextAreaWidth, sgFontSz, oFont, sgFontSz)

                rltvTextAreaWidth = g_sgLnWPt
                g_sgOnLnXPt = 0
                g_sgOnPgYPt += 14
                Dim arearect As New PageElements.Rectangle(g_sgOnLnXPt, g_sgOnPgYPt, g_sgLnWPt, 14, CmykColor.Gainsboro, 2)

                If g_boWorkingOnExistingMergeDocPgInsteadOfNewPageToAdd = False Then
                    oPageToAdd.Elements.Add(arearect)
                Else
                    g_oExistingMergeDocWorkPg.Elements.Add(arearect)
                End If

                ' The overflow is read from the area at the old position and width, so the carried
                ' text is exactly what did not fit there.
                sText = textarea.GetOverflowText

                If g_boWorkingOnExistingMergeDocPgInsteadOfNewPageToAdd = False Then
                    oPageToAdd.Elements.Add(textarea)
                Else
                    g_oExistingMergeDocWorkPg.Elements.Add(textarea)
                End If

            End If

        End While

    End Sub

#End Region

#Region "FixedWidthFont"
    ''' <summary>
    ''' Adds fixed-pitch Courier text, continuing onto new pages until all of it is placed. Each
    ''' continuation starts at the top left, because the fit routine has closed the full page and
    ''' the next call creates a new one.
    ''' </summary>
    Public Sub AddFixedWidthFontTextArea_PgBreakHandled(ByVal sText As String, Optional ByVal boDropOverflowLineSpaces As Boolean = False,
                                                        Optional ByVal sgFontSz As Single = 10,
                                                        Optional ByVal boLineSpaceSituation As Boolean = False)

        Dim sSource As String = AddFixedWidthFontTextArea(sText, sgFontSz, boLineSpaceSituation)

        ' With boDropOverflowLineSpaces, the overflow is discarded and Y is parked one point below
        ' the column bottom, so any later room check fails and forces a new page.
        If sSource <> "" Then
            If boDropOverflowLineSpaces Then
                g_sgOnPgYPt = g_sgColHPt + 1
                Exit Sub
            End If
        End If

        While sSource <> ""
            g_sgOnLnXPt = 0
            g_sgOnPgYPt = 0
            sSource = AddFixedWidthFontTextArea(sSource, sgFontSz, boLineSpaceSituation)
        End While

    End Sub
#End Region

#Region "NEWPAGE"
    ''' <summary>
    ''' Closes the open page and opens a new one, dropping any pending vertical advance so the new
    ''' page starts at Y 0. In merge mode the merge page is simply left behind, since it already
    ''' belongs to the Document.
    ''' </summary>
    Public Sub NewPage()

        g_sgAdvanceVertical = 0

        If g_boWorkingOnExistingMergeDocPgInsteadOfNewPageToAdd = False Then

            'whether used for page break or to finish, make page processing
            If oPageToAdd IsNot Nothing Then
                g_PagesToBeAdded.Add(oPageToAdd, "Page " & g_PagesToBeAdded.Count + 1)
            End If

        Else

            g_boWorkingOnExistingMergeDocPgInsteadOfNewPageToAdd = False

        End If

        ' Cleared before CreateNewPage so that the page just parked is not parked a second time.
        oPageToAdd = Nothing

        oPageToAdd = CreateNewPage()

    End Sub

#End Region

#Region "INFORMATION PACKET"
    ''' <summary>
    ''' Builds the front-page packet box: an optional customer logo at the cursor, a 540 × 85 pt
    ''' dark-gray frame from Y 295 to 380, and title, flight and footer lines placed inside the
    ''' frame by cursor moves.
    ''' </summary>
    Public Sub AddCBInfoPackBoxToFrontPage(Optional ByVal sFlightText As String = "",
                                           Optional ByVal sPPSName_ToIncludeCustomerLogo As String = "")

        If oPageToAdd Is Nothing Then
            oPageToAdd = CreateNewPage()
        End If

        Dim oPg As Page = oPageToAdd

        'LOGO:
        If sPPSName_ToIncludeCustomerLogo <> "" Then
            ' add customer logo if PPS customer DB record has it

            Dim strm As System.IO.Stream = SelnoTix.Legacy.DataBase.GetBLOBAsStream(SelnoTix.Legacy.DataBases.AS_DB, "PPSCustomers", "LogoFile", "PPSName = '" & Replace(sPPSName_ToIncludeCustomerLogo, "'", "''") & "'")
            ' The logo stream comes from the PPSCustomers table, with single quotes in the name
            ' doubled for the SQL string literal; it is drawn at the cursor.
            Me.AddImageFromStream(strm)

        End If

        Dim lnTop As New PageElements.Line(
        0, 295, 540, 295, 2, CmykColor.DarkGray)
        oPg.Elements.Add(lnTop)

        Dim lnLft As New PageElements.Line(
        0, 295, 0, 380, 2, CmykColor.DarkGray)
        oPg.Elements.Add(lnLft)

        Dim lnRgt As New PageElements.Line(
        540, 295, 540, 380, 2, CmykColor.DarkGray)
        oPg.Elements.Add(lnRgt)

        Dim lnBtm As New PageElements.Line(
        0, 380, 540, 380, 2, CmykColor.DarkGray)
        oPg.Elements.Add(lnBtm)

        ' With the cursor at Y 0, this puts the title at Y 308, 13 pt below the frame's top edge.
        VerticalPixelAdvance(308)

        AddIndentedNoteTextArea("CrewBriefing   Information Packet",
                                TextAlign.Left, Font.HelveticaBoldOblique, CmykColor.Black, 20, 14, 0)

        VerticalPixelAdvance(20)

        AddIndentedNoteTextArea("for",
                                TextAlign.Left, Font.HelveticaOblique, CmykColor.Black, 80, 9, 0)
        ' "for" queued its own height; stepping back 13 pt lands the flight line roughly level
        ' with it, indented further right at 120 pt.
        g_sgOnPgYPt -= 13

        If sFlightText <> "" Then
            AddIndentedNoteTextArea("Flight  " & sFlightText,
                                    TextAlign.Left, Font.HelveticaBold, CmykColor.Black, 120, 12, 0)
        Else
            ' Without a flight text the line reads "Flight Group"; appending the empty string
            ' changes nothing.
            AddIndentedNoteTextArea("Flight Group" & sFlightText,
                                    TextAlign.Left, Font.HelveticaBold, CmykColor.Black, 120, 12, 0)
        End If

        VerticalPixelAdvance(26)

        AddIndentedNoteTextArea("EXAMPLEAERO A/S     PPS - CrewBriefing",
                                TextAlign.Left, Font.HelveticaBoldOblique, CmykColor.Black, 385, 8, 0)

    End Sub
#End Region

#Region "CHECK ERROR"
    ''' <summary>
    ''' Adds three centred lines of a missing-items notice in red and black, separated by 20 pt
    ''' steps. Overflow text returned by AddNoteTextArea is ignored.
    ''' </summary>
    Public Sub AddSecondaryErrorPageHeading(Optional ByVal sFlightText As String = "")

        If oPageToAdd Is Nothing Then
            oPageToAdd = CreateNewPage()
        End If

        Dim oPg As Page = oPageToAdd

        VerticalPixelAdvance(30)

        AddNoteTextArea("MISSING ITEM(S)!",
                        TextAlign.Center, Font.HelveticaBold, CmykColor.Red, 24)

        VerticalPixelAdvance(20)

        AddNoteTextArea("NOTE",
                        TextAlign.Center, Font.HelveticaBold, CmykColor.Red, 60)

        VerticalPixelAdvance(20)

        AddNoteTextArea("The following flight information is missing:",
                        TextAlign.Center, Font.HelveticaBold, CmykColor.Black, 14)

    End Sub
#End Region

#Region "ADD NOTE"
    ''' <summary>
    ''' Flows note text across as many pages as needed. Each pass after the first starts at the page
    ''' top, because the previous pass closed the full page.
    ''' </summary>
    Public Sub AddNoteTextArea_PgBreakHandled(ByVal sText As String, ByVal oAlign As TextAlign, ByVal oFont As Font, ByVal oTextColor As CmykColor, Optional ByVal sgFontSize As Single = 8)

        Dim sSource As String = AddNoteTextArea(sText, oAlign, oFont, oTextColor, sgFontSize)

        While sSource <> ""

            g_sgOnLnXPt = 0
            g_sgOnPgYPt = 0
            sSource = AddNoteTextArea(sSource, oAlign, oFont, oTextColor, sgFontSize)

        End While

    End Sub

#End Region

#Region "LABEL"
    ''' <summary>
    ''' Sets a Label item with the indicated parameters.
    ''' </summary>
    ''' <param name="sText">The text of the Label.</param>
    ''' <param name="oAlign">The <see cref="ceTe.DynamicPDF.TextAlign">Dynamic PDF Textalign</see> of the Label.</param>
    ''' <param name="oFont">The <see cref="ceTe.DynamicPDF.Font">Dynamic PDF Font</see> of the Label.</param>
    ''' <param name="x">The x (horiz) offset in points of the Label.
    ''' If any of the x or y parameters are absent, the x and y positions in use will be those of the "current line and position" contained in
    ''' <see cref="g_sgOnLnXPt">g_sgOnLnXPt</see> for x, and <see cref="g_sgOnPgYPt"> g_sgOnPgYPt</see> for y.</param>
    ''' <param name="y">The y (vert) offset in points of the Label.
    ''' If any of the x or y parameters are absent, the x and y positions in use will be those of the "current line and position" contained in
    ''' <see cref="g_sgOnLnXPt">g_sgOnLnXPt</see> for x, and <see cref="g_sgOnPgYPt"> g_sgOnPgYPt</see> for y.</param>
    ''' <param name="sgFontSize">The font size for sText. When absent 10 will be used.</param>
    ''' <param name="boUnderline">Underline the text. When absent the text will be plain (<b>False</b>).</param>
    ''' <returns>Returns the <b>Single</b> value of the width of the <i>sText</i>.
    ''' The width of the Label may be used to control advancement of the "current line and position" <see cref="g_sgOnLnXPt">g_sgOnLnXPt</see>.</returns>
    Public Function AddLabel(ByVal sText As String, ByVal oAlign As TextAlign, ByVal oFont As Font, Optional ByVal x As Single = 9999, Optional ByVal y As Single = 9999, Optional ByVal sgFontSize As Single = 10, Optional ByVal boUnderline As Boolean = False) As Single

        ' 9999 marks an omitted coordinate. If either coordinate is omitted, both come from the
        ' cursor, so a given x is dropped when y is omitted.
        If x = 9999 Or y = 9999 Then
            x = g_sgOnLnXPt
            y = g_sgOnPgYPt
        End If

        ' Label width is the measured text width plus 1 pt. Right alignment ignores x and places
        ' the label flush with the line end, e.g. 541.485 − 60 = 481.485 for a 60 pt label.
        Dim sgW As Single = oFont.GetTextWidth(sText, sgFontSize) + 1

        If oAlign = TextAlign.Right Then
            x = g_sgLnWPt - sgW
        End If

        Dim label1 As New PageElements.Label(
            sText, x, y, sgW, sgFontSize, oFont, sgFontSize, oAlign)

        label1.Underline = boUnderline
        ' No page is created here, so oPageToAdd must already exist unless drawing on a merge
        ' page.
        If g_boWorkingOnExistingMergeDocPgInsteadOfNewPageToAdd = False Then
            oPageToAdd.Elements.Add(label1)
        Else
            g_oExistingMergeDocWorkPg.Elements.Add(label1)
        End If

        Return sgW

    End Function

    ''' <summary>
    ''' Adds one label spanning from the cursor X to the line end, starting a new page when the font
    ''' size plus extra height would pass the column bottom. The height is queued so the next line
    ''' starts below it, unless boNoVerticalAdvance is set.
    ''' </summary>
    Public Sub AddSingleLineLabel(
           ByVal sText As String, ByVal dpfFontName As dpfFontNames, ByVal dpfAlign As dpfAlignOptions,
           Optional ByVal sgFontSize As Single = 10, Optional ByVal boUnderline As Boolean = False,
           Optional ByVal sgAddLineHeigthPixels As Single = 0,
           Optional ByVal boNoVerticalAdvance As Boolean = False)

        Dim oFont As Font = GetDpfFont(dpfFontName)
        Dim oAlign As TextAlign = GetDpfAlign(dpfAlign)

        StartNewLn()

        ' Example: Y 780 plus a 10 pt font on a 781.5475 pt column fails the check, so the label
        ' goes at the top of a new page; this page break also ends merge mode.
        If g_sgOnPgYPt + sgFontSize + sgAddLineHeigthPixels > g_sgColHPt Then
            g_boWorkingOnExistingMergeDocPgInsteadOfNewPageToAdd = False
            oPageToAdd = CreateNewPage()
        End If

        If g_boWorkingOnExistingMergeDocPgInsteadOfNewPageToAdd = False Then
            If oPageToAdd Is Nothing Then
                oPageToAdd = CreateNewPage()
            End If
        End If

        Dim label1 As New PageElements.Label(
        sText, g_sgOnLnXPt, g_sgOnPgYPt, g_sgLnWPt, sgFontSize + sgAddLineHeigthPixels, oFont, sgFontSize, oAlign)
        label1.Underline = boUnderline

        If g_boWorkingOnExistingMergeDocPgInsteadOfNewPageToAdd = False Then
            oPageToAdd.Elements.Add(label1)
        Else
            g_oExistingMergeDocWorkPg.Elements.Add(label1)
        End If

        If boNoVerticalAdvance = False Then
            g_sgAdvanceVertical = sgFontSize + sgAddLineHeigthPixels
        End If

    End Sub

    ''' <summary>
    ''' Fixed-pitch variant. With boNoCarriageReturn the cursor X is kept, then advanced by the text
    ''' length times dChrWPt, so several calls can build one line. Earlier pieces must pass
    ''' boNoVerticalAdvance, or StartNewLn still moves Y down.
    ''' </summary>
    Public Sub AddSingleLineLabel_ForPPSTextFormat_PgBreakHandled(ByVal sText As String, ByVal dpfFontName As dpfFontNames, ByVal dChrWPt As Double,
           Optional ByVal sgFontSize As Single = 10, Optional ByVal boUnderline As Boolean = False,
           Optional ByVal sgAddLineHeigthPixels As Single = 0,
           Optional ByVal boNoVerticalAdvance As Boolean = False,
           Optional ByVal boNoCarriageReturn As Boolean = False,
           Optional ByVal eShading As BoxDrawGrayScale = BoxDrawGrayScale.None)

        Dim oFont As Font = GetDpfFont(dpfFontName)
        StartNewLn(boNoCarriageReturn)

        If g_sgOnPgYPt + sgFontSize + sgAddLineHeigthPixels > g_sgColHPt Then
            g_boWorkingOnExistingMergeDocPgInsteadOfNewPageToAdd = False
            oPageToAdd = CreateNewPage()
        End If

        If g_boWorkingOnExistingMergeDocPgInsteadOfNewPageToAdd = False Then
            If oPageToAdd Is Nothing Then
                oPageToAdd = CreateNewPage()
            End If
        End If

        ' Optional shading box behind the text, one character width per character, extended above
        ' and below the line by 9% of the font size.
        If eShading <> BoxDrawGrayScale.None Then
            Dim sgHOverlapAdjust As Single = g_dFontSzPt * g_sgChrHPercentageOverlap_ForPPSTextFormat / 100
            BoxDraw_AddBox(g_sgOnLnXPt, g_sgOnPgYPt - sgHOverlapAdjust, CharWidthPt_ForPPSTextFormat * Len(sText), g_dFontSzPt + 2 * sgHOverlapAdjust, eShading, True)
        End If

        Dim label1 As New PageElements.Label(
        sText, g_sgOnLnXPt, g_sgOnPgYPt, g_sgLnWPt, sgFontSize + sgAddLineHeigthPixels, oFont, sgFontSize)

        label1.Underline = boUnderline

        If g_boWorkingOnExistingMergeDocPgInsteadOfNewPageToAdd = False Then
            oPageToAdd.Elements.Add(label1)
        Else
            g_oExistingMergeDocWorkPg.Elements.Add(label1)
        End If

        If boNoVerticalAdvance = False Then
            g_sgAdvanceVertical = sgFontSize + sgAddLineHeigthPixels
        End If

        If boNoCarriageReturn = True Then
            ' Example: "ABC" at 6.6 pt per character moves X by 19.8 pt.
            g_sgOnLnXPt += Len(sText) * dChrWPt
        End If

    End Sub

    ''' <summary>
    ''' Draws a string of PPS box-drawing codes one glyph at a time, using lines and rectangles
    ''' instead of font glyphs. Each glyph advances X by one character width, and X returns to 0
    ''' afterwards unless boNoCarriageReturn is set.
    ''' </summary>
    Public Sub AddPPSBoxDrawChars_PgBreakHandled(ByVal sPPSBoxDrawChars As String,
                                                Optional ByVal boNoVerticalAdvance As Boolean = False,
                                                Optional ByVal boNoCarriageReturn As Boolean = False,
                                                Optional ByVal sgAddLineHeigthPixels As Single = 0,
                                                Optional ByVal eShading As BoxDrawGrayScale = BoxDrawGrayScale.None)

        StartNewLn(boNoCarriageReturn)

        ' The room check uses the stored font size, not a parameter.
        If g_sgOnPgYPt + g_dFontSzPt + sgAddLineHeigthPixels > g_sgColHPt Then
            g_boWorkingOnExistingMergeDocPgInsteadOfNewPageToAdd = False
            oPageToAdd = CreateNewPage()
        End If

        If g_boWorkingOnExistingMergeDocPgInsteadOfNewPageToAdd = False Then
            If oPageToAdd Is Nothing Then
                oPageToAdd = CreateNewPage()
            End If
        End If

        If eShading <> BoxDrawGrayScale.None Then
            Dim sgHOverlapAdjust As Single = g_dFontSzPt * g_sgChrHPercentageOverlap_ForPPSTextFormat / 100

            BoxDraw_AddBox(
            g_sgOnLnXPt,
            g_sgOnPgYPt - sgHOverlapAdjust,
            CharWidthPt_ForPPSTextFormat * Len(sPPSBoxDrawChars),
            g_dFontSzPt + 2 * sgHOverlapAdjust,
            eShading, True)

        End If

        ' Each code is mapped to a hex key first. An unmapped code gives "?", which AddBoxDrawChar
        ' rejects with an exception after the earlier glyphs of the string have already been
        ' drawn.
        For Each CCh As Char In sPPSBoxDrawChars
            AddBoxDrawChar(PPSBoxDrawCharToUnicodeHex(CCh))
        Next

        If boNoVerticalAdvance = False Then
            g_sgAdvanceVertical = g_dFontSzPt + sgAddLineHeigthPixels
        End If

        If boNoCarriageReturn = False Then
            g_sgOnLnXPt = 0
        End If

    End Sub

    ''' <summary>
    ''' Draws one glyph in the cell whose top-left corner is the cursor, with cell width g_dChrW and
    ''' height equal to the font size, then advances X. Strokes run from the cell centre to its
    ''' edges, and double lines are pairs of strokes offset to either side of the centre.
    ''' </summary>
    Public Sub AddBoxDrawChar(ByVal sBoxDrawChar_TimesRomanUnicodeHex As String)
        'TAKES A BOX DRAWING CHAR AS ITS UNICODE HEX CODE AND DRAWS IT WITH LINES AND BOXES

        Dim oColor As CmykColor = CmykColor.Black
        Dim sgHorizLnThickness As Single = 1
        Dim sgVerticalLnThickness As Single = 1

        ' At 11 pt this gives a 0.99 pt overlap above and below and 0.462 pt sideways, so strokes
        ' and shades meet those of neighbouring cells.
        Dim sgHOverlapAdjust As Single = g_dFontSzPt * g_sgChrHPercentageOverlap_ForPPSTextFormat / 100
        Dim sgWOverlapAdjust As Single = g_dChrW * g_sgChrWPercentageOverlap_ForPPSTextFormat / 100

        ' Stroke thickness is 1% of the font size plus 0.6 pt, e.g. 0.11 + 0.6 = 0.71 pt at 11 pt.
        ' Both factors are 1, so the horizontal and vertical values are equal and their order in
        ' the calls below makes no difference.
        Dim sgHLT As Single = g_dFontSzPt * sgHorizLnThickness / 100
        Dim sgVLT As Single = g_dFontSzPt * sgVerticalLnThickness / 100

        Dim sgHLT_AdDown As Single = 0.6 + sgHLT
        Dim sgVLT_AdDown As Single = 0.6 + sgVLT

        ' Each case combines half-strokes. Vertical parts go down from the centre by default, or
        ' up with the first flag; horizontal parts go right by default, or left with the first
        ' flag. Later flags pick one member of a double line and trim or extend it where double
        ' lines meet.
        Select Case sBoxDrawChar_TimesRomanUnicodeHex
            ' Space code: nothing is drawn, but X still advances.
            Case "DummySpace"

            ' Shade codes fill the whole cell, extended by the vertical overlap above and below,
            ' in light, medium or dark gray.
            Case "2591"
                BoxDraw_AddBox(g_sgOnLnXPt, g_sgOnPgYPt - sgHOverlapAdjust, g_dChrW, g_dFontSzPt + 2 * sgHOverlapAdjust, BoxDrawGrayScale.LightShade, True)
            Case "2592"
                BoxDraw_AddBox(g_sgOnLnXPt, g_sgOnPgYPt - sgHOverlapAdjust, g_dChrW, g_dFontSzPt + 2 * sgHOverlapAdjust, BoxDrawGrayScale.MediumShade, True)
            Case "2593"
                BoxDraw_AddBox(g_sgOnLnXPt, g_sgOnPgYPt - sgHOverlapAdjust, g_dChrW, g_dFontSzPt + 2 * sgHOverlapAdjust, BoxDrawGrayScale.DarkShade, True)

            Case "2502"
                BoxDrawChar_AddVertiLnPart(sgHOverlapAdjust, sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor)
                BoxDrawChar_AddVertiLnPart(sgHOverlapAdjust, sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, True)
            Case "2524"
                BoxDrawChar_AddVertiLnPart(sgHOverlapAdjust, sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor)
                BoxDrawChar_AddVertiLnPart(sgHOverlapAdjust, sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, True)
                BoxDrawChar_AddHorizLnPart(sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, True)
            Case "2561"
                BoxDrawChar_AddVertiLnPart(sgHOverlapAdjust, sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor)
                BoxDrawChar_AddVertiLnPart(sgHOverlapAdjust, sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, True)
                BoxDrawChar_AddHorizLnPart(sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, True, True, False, True)
                BoxDrawChar_AddHorizLnPart(sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, True, False, True, True)
            Case "2563"
                BoxDrawChar_AddVertiLnPart(sgHOverlapAdjust, sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, True, False, True, True)
                BoxDrawChar_AddVertiLnPart(sgHOverlapAdjust, sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, False, False, True, True)
                BoxDrawChar_AddVertiLnPart(sgHOverlapAdjust, sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, True, True, False, False)
                BoxDrawChar_AddVertiLnPart(sgHOverlapAdjust, sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, False, True, False, False)
                BoxDrawChar_AddHorizLnPart(sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, True, True)
                BoxDrawChar_AddHorizLnPart(sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, True, False, True)
            Case "2551"
                BoxDrawChar_AddVertiLnPart(sgHOverlapAdjust, sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, True, False, True, True)
                BoxDrawChar_AddVertiLnPart(sgHOverlapAdjust, sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, True, True, False, True)
                BoxDrawChar_AddVertiLnPart(sgHOverlapAdjust, sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, False, False, True, True)
                BoxDrawChar_AddVertiLnPart(sgHOverlapAdjust, sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, False, True, False, True)
            Case "2557"
                BoxDrawChar_AddHorizLnPart(sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, True, True, False, False, True)
                BoxDrawChar_AddHorizLnPart(sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, True, False, True)
                BoxDrawChar_AddVertiLnPart(sgHOverlapAdjust, sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, False, False, True, False, True)
                BoxDrawChar_AddVertiLnPart(sgHOverlapAdjust, sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, False, True, False)
            Case "255D"
                BoxDrawChar_AddHorizLnPart(sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, True, True, False, False)
                BoxDrawChar_AddHorizLnPart(sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, True, False, True, False, True)
                BoxDrawChar_AddVertiLnPart(sgHOverlapAdjust, sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, True, True, False)
                BoxDrawChar_AddVertiLnPart(sgHOverlapAdjust, sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, True, False, True, False, True)
            Case "2510"
                BoxDrawChar_AddVertiLnPart(sgHOverlapAdjust, sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor)
                BoxDrawChar_AddHorizLnPart(sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, True)
            Case "2514"
                BoxDrawChar_AddVertiLnPart(sgHOverlapAdjust, sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, True)
                BoxDrawChar_AddHorizLnPart(sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor)
            Case "2534"
                BoxDrawChar_AddVertiLnPart(sgHOverlapAdjust, sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, True)
                BoxDrawChar_AddHorizLnPart(sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, True)
                BoxDrawChar_AddHorizLnPart(sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor)
            Case "252C"
                BoxDrawChar_AddHorizLnPart(sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, True)
                BoxDrawChar_AddHorizLnPart(sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor)
                BoxDrawChar_AddVertiLnPart(sgHOverlapAdjust, sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor)
            Case "251C"
                BoxDrawChar_AddVertiLnPart(sgHOverlapAdjust, sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor)
                BoxDrawChar_AddVertiLnPart(sgHOverlapAdjust, sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, True)
                BoxDrawChar_AddHorizLnPart(sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor)
            Case "2500"
                BoxDrawChar_AddHorizLnPart(sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, True)
                BoxDrawChar_AddHorizLnPart(sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor)
            Case "253C"
                BoxDrawChar_AddHorizLnPart(sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, True)
                BoxDrawChar_AddHorizLnPart(sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor)
                BoxDrawChar_AddVertiLnPart(sgHOverlapAdjust, sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor)
                BoxDrawChar_AddVertiLnPart(sgHOverlapAdjust, sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, True)
            Case "255E"
                BoxDrawChar_AddVertiLnPart(sgHOverlapAdjust, sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor)
                BoxDrawChar_AddVertiLnPart(sgHOverlapAdjust, sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, True)
                BoxDrawChar_AddHorizLnPart(sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, False, True, False, True)
                BoxDrawChar_AddHorizLnPart(sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, False, False, True, True)
            Case "255A"
                BoxDrawChar_AddVertiLnPart(sgHOverlapAdjust, sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, True, True, False, False, True)
                BoxDrawChar_AddVertiLnPart(sgHOverlapAdjust, sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, True, False, True)
                BoxDrawChar_AddHorizLnPart(sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, False, True)
                BoxDrawChar_AddHorizLnPart(sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, False, False, True, False, True)
            Case "2554"
                BoxDrawChar_AddVertiLnPart(sgHOverlapAdjust, sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, False, True, False, False, True)
                BoxDrawChar_AddVertiLnPart(sgHOverlapAdjust, sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, False, False, True)
                BoxDrawChar_AddHorizLnPart(sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, False, True, False, False, True)
                BoxDrawChar_AddHorizLnPart(sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, False, False, True)
            Case "2566"
                BoxDrawChar_AddHorizLnPart(sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, False, True, False, True)
                BoxDrawChar_AddHorizLnPart(sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, True, True, False, True)
                BoxDrawChar_AddHorizLnPart(sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, True, False, True)
                BoxDrawChar_AddVertiLnPart(sgHOverlapAdjust, sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, False, True)
                BoxDrawChar_AddVertiLnPart(sgHOverlapAdjust, sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, False, False, True)
                BoxDrawChar_AddHorizLnPart(sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, False, False, True)
            Case "2569"
                BoxDrawChar_AddHorizLnPart(sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, True, False, True, True)
                BoxDrawChar_AddHorizLnPart(sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, False, False, True, True)
                BoxDrawChar_AddHorizLnPart(sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, True, True)
                BoxDrawChar_AddVertiLnPart(sgHOverlapAdjust, sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, True, True)
                BoxDrawChar_AddVertiLnPart(sgHOverlapAdjust, sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, True, False, True)
                BoxDrawChar_AddHorizLnPart(sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, False, True)
            Case "2560"
                BoxDrawChar_AddVertiLnPart(sgHOverlapAdjust, sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, True, True, False, True)
                BoxDrawChar_AddVertiLnPart(sgHOverlapAdjust, sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, False, True, False, True)
                BoxDrawChar_AddVertiLnPart(sgHOverlapAdjust, sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, True, False, True)
                BoxDrawChar_AddHorizLnPart(sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, False, True)
                BoxDrawChar_AddVertiLnPart(sgHOverlapAdjust, sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, False, False, True)
                BoxDrawChar_AddHorizLnPart(sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, False, False, True)
            Case "2550"
                BoxDrawChar_AddHorizLnPart(sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, False, True, False, True)
                BoxDrawChar_AddHorizLnPart(sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, False, False, True, True)
                BoxDrawChar_AddHorizLnPart(sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, True, True, False, True)
                BoxDrawChar_AddHorizLnPart(sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, True, False, True, True)
            Case "256C"
                BoxDrawChar_AddVertiLnPart(sgHOverlapAdjust, sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, True, True)
                BoxDrawChar_AddVertiLnPart(sgHOverlapAdjust, sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, True, False, True)
                BoxDrawChar_AddVertiLnPart(sgHOverlapAdjust, sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, False, True)
                BoxDrawChar_AddVertiLnPart(sgHOverlapAdjust, sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, False, False, True)
                BoxDrawChar_AddHorizLnPart(sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, True, True)
                BoxDrawChar_AddHorizLnPart(sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, False, True)
                BoxDrawChar_AddHorizLnPart(sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, True, False, True)
                BoxDrawChar_AddHorizLnPart(sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, False, False, True)
            Case "2518"
                BoxDrawChar_AddVertiLnPart(sgHOverlapAdjust, sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, True)
                BoxDrawChar_AddHorizLnPart(sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor, True)
            Case "250C"
                BoxDrawChar_AddVertiLnPart(sgHOverlapAdjust, sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor)
                BoxDrawChar_AddHorizLnPart(sgWOverlapAdjust, sgHLT_AdDown, sgVLT_AdDown, oColor)
            ' The full block fills the cell; the next two fill the lower or upper half, each
            ' extended by the overlap on its outer side.
            Case "2588"
                BoxDraw_AddBox(g_sgOnLnXPt, g_sgOnPgYPt - sgHOverlapAdjust, g_dChrW, g_dFontSzPt + 2 * sgHOverlapAdjust, BoxDrawGrayScale.Black, True)
            Case "2584"
                BoxDraw_AddBox(g_sgOnLnXPt, g_sgOnPgYPt + g_dFontSzPt / 2, g_dChrW, g_dFontSzPt / 2 + sgHOverlapAdjust, BoxDrawGrayScale.Black, True)
            Case "2580"
                BoxDraw_AddBox(g_sgOnLnXPt, g_sgOnPgYPt - sgHOverlapAdjust, g_dChrW, g_dFontSzPt / 2 + sgHOverlapAdjust, BoxDrawGrayScale.Black, True)
            ' Three short horizontal strokes at a quarter, half and three quarters of the font
            ' height, each spanning the middle 6/8 of the cell width; these elements go straight
            ' to oPageToAdd.
            Case "2261"
                Dim x1 As Single = g_sgOnLnXPt + g_dChrW / 8
                Dim y1 As Single = g_sgOnPgYPt + g_dFontSzPt * 1 / 4
                Dim x2 As Single = x1 + g_dChrW * 6 / 8
                Dim y2 As Single = y1
                Dim boxdrawpart1 As New PageElements.Line(x1, y1, x2, y2, sgVLT_AdDown, oColor)
                oPageToAdd.Elements.Add(boxdrawpart1)

                y1 += g_dFontSzPt * 1 / 4
                y2 = y1
                Dim boxdrawpart2 As New PageElements.Line(x1, y1, x2, y2, sgVLT_AdDown, oColor)
                oPageToAdd.Elements.Add(boxdrawpart1)

                y1 += g_dFontSzPt * 1 / 4
                y2 = y1
                Dim boxdrawpart3 As New PageElements.Line(x1, y1, x2, y2, sgVLT_AdDown, oColor)
                oPageToAdd.Elements.Add(boxdrawpart1)

                oPageToAdd.Elements.Add(boxdrawpart1)
                oPageToAdd.Elements.Add(boxdrawpart2)
                oPageToAdd.Elements.Add(boxdrawpart3)

            ' A filled square one third of the cell size, centred in the cell.
            Case "25A0"
                BoxDraw_AddBox(g_sgOnLnXPt + g_dChrW / 3, g_sgOnPgYPt + g_dFontSzPt / 3, g_dChrW / 3, g_dFontSzPt / 3, BoxDrawGrayScale.Black, True)

            ' Any key without a case, including the "?" from an unmapped code, aborts with an
            ' exception.
            Case Else
                Throw New System.Exception("Unknown boxdraw character")

        End Select

        ' The advance uses the width from the current font size, while the strokes above use
        ' g_dChrW, fixed at construction; the two agree only at 11 pt.
        g_sgOnLnXPt += CharWidthPt_ForPPSTextFormat()

    End Sub

    ''' <summary>
    ''' Maps a character's code value to the hex key that AddBoxDrawChar switches on. Code 32 gives
    ''' the space key, and any code without a case gives "?".
    ''' </summary>
    Public Function PPSBoxDrawCharToUnicodeHex(ByVal chrPPSBoxDrawChar As Char) As String
        'CONVERTS A PPS BOX DRAWING CHARACTER CODE TO THE UNICODE HEX CODE OF THE CHARACTER
        Dim sUnicodeAsUTF8ENHex As String = "?"
        Select Case AscW(chrPPSBoxDrawChar)
            Case 32 : sUnicodeAsUTF8ENHex = "DummySpace"
            Case 176 : sUnicodeAsUTF8ENHex = "2591" 'Light shade            (25% gray)
            Case 177 : sUnicodeAsUTF8ENHex = "2592" 'Medium shade           (50% gray)
            Case 178 : sUnicodeAsUTF8ENHex = "2593" 'Dark shade             (75% gray)
            Case 179 : sUnicodeAsUTF8ENHex = "2502"
            Case 180 : sUnicodeAsUTF8ENHex = "2524"
            Case 181 : sUnicodeAsUTF8ENHex = "2561"
            Case 185 : sUnicodeAsUTF8ENHex = "2563"
            Case 186 : sUnicodeAsUTF8ENHex = "2551"
            Case 187 : sUnicodeAsUTF8ENHex = "2557"
            Case 188 : sUnicodeAsUTF8ENHex = "255D"
            Case 191 : sUnicodeAsUTF8ENHex = "2510"
            Case 192 : sUnicodeAsUTF8ENHex = "2514"
            Case 193 : sUnicodeAsUTF8ENHex = "2534"
            Case 194 : sUnicodeAsUTF8ENHex = "252C"
            Case 195 : sUnicodeAsUTF8ENHex = "251C"
            Case 196 : sUnicodeAsUTF8ENHex = "2500"
            Case 197 : sUnicodeAsUTF8ENHex = "253C"
            Case 198 : sUnicodeAsUTF8ENHex = "255E"
            Case 200 : sUnicodeAsUTF8ENHex = "255A"
            Case 201 : sUnicodeAsUTF8ENHex = "2554"
            Case 202 : sUnicodeAsUTF8ENHex = "2566"
            Case 203 : sUnicodeAsUTF8ENHex = "2569"
            Case 204 : sUnicodeAsUTF8ENHex = "2560"
            Case 205 : sUnicodeAsUTF8ENHex = "2550"
            Case 206 : sUnicodeAsUTF8ENHex = "256C"
            Case 217 : sUnicodeAsUTF8ENHex = "2518"
            Case 218 : sUnicodeAsUTF8ENHex = "250C"
            Case 219 : sUnicodeAsUTF8ENHex = "2588"
            Case 220 : sUnicodeAsUTF8ENHex = "2584"
            Case 223 : sUnicodeAsUTF8ENHex = "2580"
            Case 240 : sUnicodeAsUTF8ENHex = "2261"
            Case 254 : sUnicodeAsUTF8ENHex = "25A0" 'Dot box
            Case Else
                sUnicodeAsUTF8ENHex = "?"
        End Select
        Return sUnicodeAsUTF8ENHex
    End Function

#End Region

#Region "SECTION HEADING"
    ''' <summary>
    ''' Adds a bold heading line that does not belong to an airport, moving it whole to a new page
    ''' when it would not fit together with iCarryPixelHeightUnderHeading. The carry height reserves
    ''' room for what follows but is not added to the vertical advance.
    ''' </summary>
    Public Sub AddSectionHeadingNONApt(ByVal sHeadingText As String, Optional ByVal iCarryPixelHeightUnderHeading As Integer = 0, Optional ByVal sFlightRelevanceRef As String = "", Optional ByVal iFontSize As Single = 10)

        If g_boWorkingOnExistingMergeDocPgInsteadOfNewPageToAdd = False Then
            If oPageToAdd Is Nothing Then
                oPageToAdd = CreateNewPage()
            End If
        End If

        StartNewLn()

        ' With boStartOnNewPgIfNotRoomOnPresentPg set to True, a non-empty return means nothing
        ' was drawn and the current page was closed. The heading is then drawn at the top of a new
        ' page, using the height the fit routine measured.
        If FitTextAreaOnPg(
            sHeadingText, Font.HelveticaBold, iFontSize, CmykColor.Black, True, CShort(iCarryPixelHeightUnderHeading), TextAlign.Left) <> "" Then ' GIVES sREST

            g_boWorkingOnExistingMergeDocPgInsteadOfNewPageToAdd = False

            oPageToAdd = CreateNewPage()

            Dim theArea As New PageElements.TextArea(
            sHeadingText, g_sgOnLnXPt, g_sgOnPgYPt, g_sgLnWPt - g_sgOnLnXPt, g_sgTextAreaHeightRequired, Font.HelveticaBold, iFontSize)

            oPageToAdd.Elements.Add(theArea)
            g_sgAdvanceVertical = g_sgTextAreaHeightRequired 'add the height to be allocated at end of current line to next line

        End If

        ' In flight-group mode, a "no NOTAMs" heading is followed by the right-aligned flight
        ' relevance reference on the next line, pulled up 10 pt after StartNewLn applies the
        ' heading height.
        If g_boFlightGroup Then
            If InStr(sHeadingText, "No relevant NOTAMs found") <> 0 Then
                g_sgOnPgYPt -= 10
                AddNoteTextArea(sFlightRelevanceRef & "     ",
                                TextAlign.Right, Font.Courier, CmykColor.Black, iFontSize)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Applies the pending vertical advance and clears it; X returns to 0 unless boNoCarriageReturn
    ''' is set. This is how one element's height moves the next element down, e.g. Y 100 with 13 pt
    ''' pending becomes 113.
    ''' </summary>
    Public Sub StartNewLn(Optional ByVal boNoCarriageReturn As Boolean = False)

        If boNoCarriageReturn = False Then
            g_sgOnLnXPt = 0
        End If
        g_sgOnPgYPt += g_sgAdvanceVertical
        g_sgAdvanceVertical = 0

    End Sub

    ''' <summary>
    ''' Inserts blank space equal to the measured height of iLines Courier lines. The placeholder
    ''' text only sets the height, and the fit routine draws a single space in its place. If the
    ''' space does not fit, the page is closed and no space carries over to the next page.
    ''' </summary>
    Public Sub LineSpace(ByVal iLines As Int32, Optional ByVal sgFontSz As Single = 10)
        'WORKS ONLY IF THE TEXTAREA FITS ON ONE FRESH NEW PAGE
        If iLines > 0 Then
            Dim sTextArea As String = "Linespace"
            For c As Integer = 1 To iLines
                If c > 1 Then
                    sTextArea &= vbCrLf & "Linespace"
                End If
            Next
            AddFixedWidthFontTextArea_PgBreakHandled(sTextArea, True, sgFontSz, True)
        End If
    End Sub

    ''' <summary>
    ''' Draws a 3 pt gray bar at the cursor, either full width or inset 40 pt from each end of the
    ''' line. No vertical advance is queued, so the next element starts at the bar's own Y unless
    ''' the caller advances.
    ''' </summary>
    Public Sub AddHorizontalDivider(Optional ByVal boWholeLineWidth As Boolean = False)

        Dim x1 As Single
        Dim x2 As Single

        StartNewLn()

        ' Near the column bottom a new page is started, and the bar is placed 5 pt below its top.
        If g_sgOnPgYPt + 3 > g_sgColHPt Then
            g_boWorkingOnExistingMergeDocPgInsteadOfNewPageToAdd = False
            oPageToAdd = CreateNewPage()
            g_sgOnPgYPt += 5
        End If

        If g_boWorkingOnExistingMergeDocPgInsteadOfNewPageToAdd = False Then
            If oPageToAdd Is Nothing Then
                oPageToAdd = CreateNewPage()
            End If
        End If

        ' The rectangle takes a width, not an end point. In the inset case it starts at X + 40
        ' with width line − 80, so with X at 0 it spans 40 to 501.485 pt on A4 portrait.
        If boWholeLineWidth = False Then
            x1 = g_sgOnLnXPt + 40
            x2 = g_sgLnWPt - 80
        Else
            x1 = g_sgOnLnXPt
            x2 = g_sgLnWPt
        End If

        Dim label1 As New PageElements.Rectangle(
            x1, g_sgOnPgYPt, x2, 3, CmykColor.Gainsboro, 2)

        If g_boWorkingOnExistingMergeDocPgInsteadOfNewPageToAdd = False Then
            oPageToAdd.Elements.Add(label1)
        Else
            g_oExistingMergeDocWorkPg.Elements.Add(label1)
        End If

    End Sub

    ''' <summary>
    ''' Adds a bookmark pointing 10 pt above the top of a page. By default the target is the
    ''' Document's first page via the Pages property, which runs PrepareDocForOutput and closes the
    ''' open page; it throws when the Document has no page. With boAddToCurrentPg, the open or merge
    ''' page is used and nothing is closed.
    ''' </summary>
    Public Sub AddBookmark(ByVal sText As String, Optional boAddToCurrentPg As Boolean = False)

        Dim booki As New PageElements.Bookmark(
            sText, 0, -10)

        If boAddToCurrentPg = False Then
            If Pages.Count > 0 Then
                Pages(0).Elements.Add(booki)
            Else
                Throw New System.Exception("No page to add bookmark to")
            End If
        Else
            If g_boWorkingOnExistingMergeDocPgInsteadOfNewPageToAdd = False Then
                oPageToAdd.Elements.Add(booki)
            Else
                g_oExistingMergeDocWorkPg.Elements.Add(booki)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Queues iPixels of extra space after applying any pending advance, e.g. after a 13 pt line
    ''' with 20 requested, the next element starts 33 pt below that line's top. Within 3 pt of the
    ''' column bottom a new page starts instead, and the requested space is dropped.
    ''' </summary>
    Public Sub VerticalPixelAdvance(ByVal iPixels As Int16)

        StartNewLn()

        If g_sgOnPgYPt + 3 > g_sgColHPt Then
            g_boWorkingOnExistingMergeDocPgInsteadOfNewPageToAdd = False
            oPageToAdd = CreateNewPage()
            Exit Sub
        End If

        If g_boWorkingOnExistingMergeDocPgInsteadOfNewPageToAdd = False Then
            If oPageToAdd Is Nothing Then
                oPageToAdd = CreateNewPage()
            End If
        End If

        g_sgAdvanceVertical += iPixels

    End Sub
#End Region

#Region "IMAGE"
    ''' <summary>
    ''' Places an image at the cursor plus the offsets. Nothing is queued vertically, so the image
    ''' height has to be reserved with EnsureRoomOnPageForPixelHeight or VerticalPixelAdvance.
    ''' </summary>
    Public Sub AddImageFromStream(ByVal s As System.IO.Stream, Optional ByVal sgScale As Single = 1, Optional ByVal sgXOffSet As Single = 0, Optional ByVal sgYOffSet As Single = 0)

        Dim img1 As New PageElements.Image(
            s, g_sgOnLnXPt + sgXOffSet, g_sgOnPgYPt + sgYOffSet, sgScale)

        If g_boWorkingOnExistingMergeDocPgInsteadOfNewPageToAdd = False Then
            If oPageToAdd Is Nothing Then
                oPageToAdd = CreateNewPage()
            End If
            oPageToAdd.Elements.Add(img1)
        Else
            g_oExistingMergeDocWorkPg.Elements.Add(img1)
        End If

    End Sub

    ''' <summary>
    ''' Like AddImageFromStream but from a file; a positive target height in cm replaces sgScale
    ''' with a scale computed by GraphicsDimensioner. A missing file draws the embedded NoImage.png
    ''' resource instead, at the same position and scale.
    ''' </summary>
    Public Sub AddImageFromFile(ByVal sFilePath As String, Optional ByVal sgScale As Single = 1, Optional ByVal sgXOffSet As Single = 0, Optional ByVal sgYOffSet As Single = 0, Optional ByVal sgGraphicsTargetHeightCm As Single = 0)

        If IO.File.Exists(sFilePath) Then

            If sgGraphicsTargetHeightCm > 0 Then
                Dim GDim As New GraphicsDimensioner
                GDim.SourceFilePath = sFilePath
                sgScale = GDim.GetScaleForTargetDimensions(sgGraphicsTargetHeightCm, 0)
            End If

            Dim img1 As New PageElements.Image(
                sFilePath, g_sgOnLnXPt + sgXOffSet, g_sgOnPgYPt + sgYOffSet, sgScale)

            If g_boWorkingOnExistingMergeDocPgInsteadOfNewPageToAdd = False Then
                If oPageToAdd Is Nothing Then
                    oPageToAdd = CreateNewPage()
                End If
                oPageToAdd.Elements.Add(img1)
            Else
                g_oExistingMergeDocWorkPg.Elements.Add(img1)
            End If

        Else

            Dim s As IO.Stream = System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("SELNOTIX.NoImage.png")

            Dim img1 As New PageElements.Image(
                s, g_sgOnLnXPt + sgXOffSet, g_sgOnPgYPt + sgYOffSet, sgScale)

            If g_boWorkingOnExistingMergeDocPgInsteadOfNewPageToAdd = False Then
                If oPageToAdd Is Nothing Then
                    oPageToAdd = CreateNewPage()
                End If
                oPageToAdd.Elements.Add(img1)
            Else
                g_oExistingMergeDocWorkPg.Elements.Add(img1)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Applies the pending advance and starts a new page if sgPixelHeight would pass the column
    ''' bottom. It queues no advance itself, so the height still has to be added after drawing.
    ''' </summary>
    Public Sub EnsureRoomOnPageForPixelHeight(ByVal sgPixelHeight As Single)

        StartNewLn()

        If g_sgOnPgYPt + sgPixelHeight > g_sgColHPt Then
            g_boWorkingOnExistingMergeDocPgInsteadOfNewPageToAdd = False
            oPageToAdd = CreateNewPage()
        End If

        If g_boWorkingOnExistingMergeDocPgInsteadOfNewPageToAdd = False Then
            If oPageToAdd Is Nothing Then
                oPageToAdd = CreateNewPage()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Closes the open page and makes a page imported from another PDF the open page, so later
    ''' drawing lands on top of its content. Leaving merge mode here means the imported page is
    ''' collected like any created page; the cursor is not reset.
    ''' </summary>
    Public Sub AddPageFromExistingPDFFile(ByVal sFilePath As String, Optional ByVal iPageNumber As Int16 = 1)

        g_boWorkingOnExistingMergeDocPgInsteadOfNewPageToAdd = False

        If oPageToAdd IsNot Nothing Then
            g_PagesToBeAdded.Add(oPageToAdd, "Page " & g_PagesToBeAdded.Count + 1)
        End If

        oPageToAdd = ImportPage(sFilePath, iPageNumber)

    End Sub

#End Region

#Region "ATCBOX_BLACK"
    ''' <summary>
    ''' Draws an X over a 0.5 cm square at absolute cm coordinates, e.g. (2, 3) gives a stroke from
    ''' (56.7, 85.05) to (70.875, 99.225) pt and another stroke crosswise.
    ''' </summary>
    Public Sub CrossOutBox(ByVal sgXCm As Single, ByVal sgYCm As Single)

        If g_boWorkingOnExistingMergeDocPgInsteadOfNewPageToAdd = False Then
            oPageToAdd.Elements.Add(New PageElements.Line(c_dCm2Pt * sgXCm, c_dCm2Pt * sgYCm, (c_dCm2Pt * (sgXCm + 0.5)), (c_dCm2Pt * (sgYCm + 0.5)), 1))
            oPageToAdd.Elements.Add(New PageElements.Line(c_dCm2Pt * sgXCm, (c_dCm2Pt * (sgYCm + 0.5)), (c_dCm2Pt * (sgXCm + 0.5)), (c_dCm2Pt * sgYCm), 1))
        Else
            g_oExistingMergeDocWorkPg.Elements.Add(New PageElements.Line(c_dCm2Pt * sgXCm, c_dCm2Pt * sgYCm, (c_dCm2Pt * (sgXCm + 0.5)), (c_dCm2Pt * (sgYCm + 0.5)), 1))
            g_oExistingMergeDocWorkPg.Elements.Add(New PageElements.Line(c_dCm2Pt * sgXCm, (c_dCm2Pt * (sgYCm + 0.5)), (c_dCm2Pt * (sgXCm + 0.5)), (c_dCm2Pt * sgYCm), 1))
        End If

    End Sub
    ''' <summary>
    ''' Draws a horizontal line between two X positions given in cm. Omitting sgYCm (-1) places it
    ''' where the next line would start: cursor Y plus pending advance, converted to cm, plus the
    ''' offset. For example, Y 100 pt with 14 pending gives 114 / 28.35 ≈ 4.02 cm.
    ''' </summary>
    Public Sub AddHorizontalLine(ByVal sgXCm As Single, ByVal sgX2Cm As Single, ByVal oColor As CmykColor, Optional ByVal sgYCm As Single = -1, Optional ByVal sgYOffsetCm As Single = 0, Optional ByVal sgLnWidth As Single = 1)

        If sgYCm = -1 Then
            sgYCm = g_sgOnPgYPt / c_dCm2Pt + sgYOffsetCm + g_sgAdvanceVertical / c_dCm2Pt
        End If

        If g_boWorkingOnExistingMergeDocPgInsteadOfNewPageToAdd = False Then
            oPageToAdd.Elements.Add(New PageElements.Line(c_dCm2Pt * sgXCm, c_dCm2Pt * sgYCm, (c_dCm2Pt * sgX2Cm), (c_dCm2Pt * sgYCm), sgLnWidth, oColor))
        Else
            g_oExistingMergeDocWorkPg.Elements.Add(New PageElements.Line(c_dCm2Pt * sgXCm, c_dCm2Pt * sgYCm, (c_dCm2Pt * sgX2Cm), (c_dCm2Pt * sgYCm), sgLnWidth, oColor))
        End If

    End Sub
#End Region

#Region "WX BY APT TYPE"
    ''' <summary>
    ''' Writes the weather part of an airport section and returns the same content as plain text.
    ''' With no reports, the heading alone carries the no-data note. Otherwise each non-empty report
    ''' is printed, and a report equal to "ERROR" is replaced by a red warning. The heading takes
    ''' codes and name from the Airport object (boWX) even in flight-group mode.
    ''' </summary>
    Public Function AddWXByAptType(ByVal oRelevantAirportType As SectionHeadingType, ByVal oRelevantAirport As Airport, Optional ByVal boFlightGroup As Boolean = False) As String
        Dim sb As New System.Text.StringBuilder
        ' In flight-group mode every type except AdequateAirport is headed as a flight group
        ' airport.
        If g_boFlightGroup And oRelevantAirportType <> SectionHeadingType.AdequateAirport Then
            oRelevantAirportType = SectionHeadingType.FlightGroup
        End If
        ' WX data: add SA, FC, FT section headings and text
        If oRelevantAirport.NoWXReportsAvailable Then ' i.e. no WX reports at all
            Dim sTextForNoDataFound As String = ":    No SA, FC or FT found"
            g_sTempStr = AddSectionHeadingForApt(oRelevantAirportType, oRelevantAirport, True, sTextForNoDataFound, "N/A", , , , , , True)
            sb.Append(g_sTempStr)
        Else
            g_sTempStr = AddSectionHeadingForApt(oRelevantAirportType, oRelevantAirport, , , , , , , , , True)
            sb.Append(g_sTempStr)

            ' SA
            If oRelevantAirport.SA <> "" Then
                If oRelevantAirport.SA <> "ERROR" Then
                    AddWXReportTextAreas_PgBreakHandled(WXReportType.SA, oRelevantAirport.SA)
                    sb.Append(vbCrLf & "  SA   ")
                    sb.Append(oRelevantAirport.SA)
                Else
                    g_sTempStr = "WARNING!   ERROR - METAR MAY BE MISSING."
                    AddNoteTextArea_PgBreakHandled(g_sTempStr, TextAlign.Left, Font.HelveticaBold, CmykColor.Red, 10)
                    sb.Append(vbCrLf & " " & g_sTempStr)
                End If
            End If

            ' FC
            If oRelevantAirport.FC <> "" Then
                If oRelevantAirport.FC <> "ERROR" Then
                    AddWXReportTextAreas_PgBreakHandled(WXReportType.FC, oRelevantAirport.FC)
                    sb.Append(vbCrLf & "  FC   ")
                    sb.Append(oRelevantAirport.FC)
                Else
                    g_sTempStr = "WARNING!   ERROR - TAF MAY BE MISSING."
                    AddNoteTextArea_PgBreakHandled(g_sTempStr, TextAlign.Left, Font.HelveticaBold, CmykColor.Red, 10)
                    sb.Append(vbCrLf & " " & g_sTempStr)
                End If
            End If

            ' FT
            If oRelevantAirport.FT <> "" Then
                If oRelevantAirport.FT <> "ERROR" Then
                    AddWXReportTextAreas_PgBreakHandled(WXReportType.FT, oRelevantAirport.FT)
                    sb.Append(vbCrLf & "  FT   ")
                    sb.Append(oRelevantAirport.FT)
                Else
                    g_sTempStr = "WARNING!   ERROR - LONG TAF MAY BE MISSING."
                    AddNoteTextArea_PgBreakHandled(g_sTempStr, TextAlign.Left, Font.HelveticaBold, CmykColor.Red, 10)
                    sb.Append(vbCrLf & " " & g_sTempStr)
                End If
            End If

        End If

        ' return the text as added, to be used for text-type export purposes
        Return vbCrLf & sb.ToString

    End Function
#End Region

#Region "EXCLUDED NOTAMS LINK TO RECORD"
    ''' <summary>
    ''' Right-aligns lead text followed by a link on a new line. The combined width plus 2 pt sets
    ''' the start X, e.g. 100 pt of text on a 541.485 pt line starts at 439.485. The lead text fills
    ''' its own width, and AddLink draws the link right after it.
    ''' </summary>
    Public Sub AddExcludedNOTAMsLineWLeadTextAndLink(ByVal sLeadText As String, ByVal sTrailingLinkChars As String, ByVal sTrailingLinkURL As String,
                  Optional ByVal sgFontSz As Single = 8)
        StartNewLn()
        ' Drawing below always targets oPageToAdd.
        If g_sgOnPgYPt + sgFontSz > g_sgColHPt Then
            oPageToAdd = CreateNewPage()
        End If
        If oPageToAdd Is Nothing Then
            oPageToAdd = CreateNewPage()
        End If

        Dim sgTextOnLn As Single
        Dim oFont As Font = Font.Helvetica
        sgTextOnLn = oFont.GetTextWidth(sLeadText & sTrailingLinkChars, sgFontSz) + 2
        g_sgOnLnXPt = g_sgLnWPt - sgTextOnLn

        Dim sgLeadTextW As Single = oFont.GetTextWidth(sLeadText, sgFontSz) + 1
        Dim RlvtTextArea As New PageElements.TextArea(sLeadText, g_sgOnLnXPt, g_sgOnPgYPt, sgLeadTextW, 8, oFont, sgFontSz, TextAlign.Right)
        oPageToAdd.Elements.Add(RlvtTextArea)
        g_sgOnLnXPt += sgLeadTextW

        AddLink(g_sgOnLnXPt, g_sgOnPgYPt, sTrailingLinkChars, sTrailingLinkURL, sgFontSz)
        g_sgAdvanceVertical = sgFontSz + 2
    End Sub
#End Region

#Region "NOTAM BY APT TYPE"
    ''' <summary>
    ''' Writes the NOTAM part of an airport section and returns it as text. Empty input, or a first
    ''' row whose column 1 starts with "NONE FOUND", gives a heading with the no-data note.
    ''' Otherwise each NOTAM is placed under a right-aligned Q-code description, and the whole list
    ''' is drawn as one Courier block that flows across pages.
    ''' </summary>
    Public Function AddNOTAMsByAptType(ByVal oRelevantAirportType As SectionHeadingType, ByVal oRelevantAirport As Airport, ByVal arrIncludedNOTAMs() As System.Data.DataRow,
         Optional ByVal sFlightRelevanceRef As String = "N/A", Optional ByVal iPresentationOrder As Integer = 0, Optional ByVal sICAO As String = "", Optional ByVal sIATA As String = "N/A", Optional ByVal sAptName As String = "", Optional ByVal sAptRwyList As String = "N/A") As String

        Dim sb As New System.Text.StringBuilder

        If arrIncludedNOTAMs.Length = 0 OrElse Left(arrIncludedNOTAMs(0)(1), 10) = "NONE FOUND" Then

            Dim sTextForNoDataFound As String = ":    No relevant NOTAMs found"
            If g_boFlightGroup Then
                g_sTempStr = AddSectionHeadingForApt(oRelevantAirportType, Nothing, False, sTextForNoDataFound, ArabicToRomanFlightRelevanceRef(sFlightRelevanceRef), iPresentationOrder, sICAO, sIATA, sAptName, sAptRwyList, False)
            Else
                g_sTempStr = AddSectionHeadingForApt(oRelevantAirportType, oRelevantAirport, True, sTextForNoDataFound, "N/A")
            End If
            sb.Append(g_sTempStr)

        Else ' RECORDS FOUND TO BE ADDED

            If g_boFlightGroup Then
                ' In flight-group mode the heading takes codes and name from the string arguments
                ' and shows the relevance reference in Roman numerals. Both branches reserve 10 +
                ' 15 = 25 pt below the heading, so it does not end a page alone.
                g_sTempStr = AddSectionHeadingForApt(oRelevantAirportType, Nothing, False, , ArabicToRomanFlightRelevanceRef(sFlightRelevanceRef), iPresentationOrder, sICAO, sIATA, sAptName, sAptRwyList, False, 15)
            Else
                g_sTempStr = AddSectionHeadingForApt(oRelevantAirportType, oRelevantAirport, , , , , , , , , False, 15)
            End If

            sb.Append(g_sTempStr & vbCrLf & vbCrLf)

            Dim sb2 As New System.Text.StringBuilder
            Dim boFirstNOTAMOnPg As Boolean = True

            Dim sErrorTextAreaTest As String
            Dim sCheckQCode As String = ""
            Dim sQCodeDescr As String = ""
            ' Eighty spaces; taking 80 minus the description length of them right-aligns the
            ' description at column 80, e.g. a 20-character description gets 60 spaces. A
            ' description longer than 80 characters makes the length negative, and Substring
            ' throws.
            Dim sPadding As String = "                                                                                "
            Dim iPadLen As Int32 = Len(sPadding)

            For iNOTAM As Int32 = 0 To arrIncludedNOTAMs.Length - 1

                Dim drNOTAM As System.Data.DataRow = arrIncludedNOTAMs(iNOTAM)

                'CHECK THE QCODE, lookup in NOTAM description hashtable and add text label on new line
                If g_boFlightGroup = False Then
                    ' Row columns differ by mode. The Q-code is in column 3 normally and column 10
                    ' in flight-group mode, and the NOTAM text is in column 2 in both;
                    ' flight-group rows also carry a relevance reference in column 4 and a status
                    ' in column 1.
                    sCheckQCode = drNOTAM(3)
                Else
                    sCheckQCode = drNOTAM(10)
                End If
                sQCodeDescr = GetQCodeDescription(sCheckQCode)

                If boFirstNOTAMOnPg = True Then
                    'START NEW NOTAM GROUP
                    sb2.Append(sPadding.Substring(0, iPadLen - Len(sQCodeDescr)))
                    sb2.Append(sQCodeDescr)
                    sb2.Append(vbCrLf)
                    boFirstNOTAMOnPg = False
                Else
                    'CONTINUE WITH NEXT NOTAM
                    sb2.Append(vbCrLf)
                    sb2.Append(sPadding.Substring(0, iPadLen - Len(sQCodeDescr)))
                    sb2.Append(sQCodeDescr)
                    sb2.Append(vbCrLf)

                End If

                If g_boFlightGroup = False Then
                    sb2.Append(drNOTAM(2))
                Else
                    ' A row whose column 1 starts with "ERROR for " prints the first row's column
                    ' 2 in red as a separate note and also adds it to the text output.
                    If Left(drNOTAM(1), 10) <> "ERROR for " Then
                        sb2.Append(AddFlightRelevanceRefToNOTAM(drNOTAM(2), drNOTAM(4)))
                    Else
                        sErrorTextAreaTest = arrIncludedNOTAMs(0)(2)
                        ' CASE DATABASE NOT FOUND
                        AddNoteTextArea_PgBreakHandled(sErrorTextAreaTest, TextAlign.Left, Font.HelveticaBold, CmykColor.Red, 10)
                        sb2.Append(vbCrLf & sErrorTextAreaTest & vbCrLf)
                    End If
                End If

            Next

            ' The block is drawn after the loop, so the red error notes appear on the page before
            ' the NOTAM list.
            AddNoteTextArea_PgBreakHandled(sb2.ToString, TextAlign.Left, Font.Courier, CmykColor.Black, 10)
            sb.Append(sb2.ToString)

        End If

        Return vbCrLf & sb.ToString

    End Function
#End Region

#Region "GET QCODE DESCR"
    ''' <summary>
    ''' Returns the bracketed description for a Q-code, keyed by its second and third characters,
    ''' e.g. "QABCD" looks up "AB" and falls back to "[No abbreviation for QAB]". Codes shorter than
    ''' three characters throw. The table is loaded on first use; if loading throws, the flag stays
    ''' False and the next call retries.
    ''' </summary>
    Public Function GetQCodeDescription(ByVal sQCode As String) As String
        Dim sText As String = "[No abbreviation for " & sQCode.Substring(0, 3) & "]"
        If g_boQCodeDescriptionsLoaded = False Then
            LoadQCodeDescriptions()
            g_boQCodeDescriptionsLoaded = True
        End If
        Dim sQCodeAbbr As String = sQCode.Substring(1, 2)
        If g_hasQCodeDescriptions.ContainsKey(sQCodeAbbr) Then
            sText = g_hasQCodeDescriptions(sQCodeAbbr)
        End If
        Return sText
    End Function
    ''' <summary>
    ''' Fills the table from a stored procedure, with column 0 as the key and column 1 as the
    ''' description, stored wrapped in square brackets. A repeated key makes Hashtable.Add throw.
    ''' </summary>
    Public Function LoadQCodeDescriptions() As Hashtable

        g_hasQCodeDescriptions = New Hashtable

        Dim dpfsstmpl = "as_WebCB_GetQCodeDescriptions"

        Using cn As New SqlConnection(SelnoTix.Legacy.DataBase.SqlConnStr(SelnoTix.Legacy.DataBases.AS_DB))
            Using cm As New SqlCommand
                cm.CommandText = dpfsstmpl
                cm.Connection = cn
                cm.CommandType = CommandType.StoredProcedure
                cn.Open()

                Using rd As SqlDataReader = cm.ExecuteReader

                    Dim sQAbbr As String = ""
                    Dim sDescr As String = ""
                    While rd.Read

                        sQAbbr = rd.GetString(0)
                        sDescr = rd.GetString(1)
                        g_hasQCodeDescriptions.Add(sQAbbr, "[" & sDescr & "]")
                    End While
                End Using
            End Using
        End Using

        Return g_hasQCodeDescriptions
    End Function
#End Region

#Region "NOTAMS BY FIR"
    ''' <summary>
    ''' Adds a PDF document section with the NOTAMs related to the specified FIR.
    ''' </summary>
    ''' <param name="_sRlvtFIR">The FIR.</param>
    ''' <param name="arrIncludedNOTAMs">The NOTAM rows to include.</param>
    ''' <param name="sFlightRelevanceRef">The flight relevance reference.</param>
    ''' <returns>The NOTAM(s) for the FIR as text.</returns>
    Public Function FG_AddNOTAMsForFIR(ByVal _sRlvtFIR As String, ByVal arrIncludedNOTAMs() As System.Data.DataRow, Optional ByVal sFlightRelevanceRef As String = "N/A") As String

        Dim sb As New System.Text.StringBuilder

        ' Unlike the airport version, the no-data marker must equal "NONE FOUND for " plus this
        ' FIR exactly.
        If arrIncludedNOTAMs.Length = 0 OrElse arrIncludedNOTAMs(0)(1) = "NONE FOUND for " & _sRlvtFIR Then

            Dim sTextForNoDataFound As String = ":    No relevant NOTAMs found"
            ' The text output gets the raw relevance reference, while the heading shows it in
            ' Roman numerals.
            If sFlightRelevanceRef <> "" AndAlso sFlightRelevanceRef <> "N/A" Then
                sb.Append(vbCrLf & sFlightRelevanceRef)
            End If
            AddSectionHeadingNONApt("FIR   " & _sRlvtFIR & sTextForNoDataFound, , ArabicToRomanFlightRelevanceRef(sFlightRelevanceRef))

            g_sTempStr = "FIR " & _sRlvtFIR & sTextForNoDataFound

            sb.Append(g_sTempStr)

        Else ' RECORDS FOUND TO BE ADDED

            Dim sFIRText As String = ""

            ' A FIR ending in "XX", in any case, is labelled in the plural.
            If UCase(Right(_sRlvtFIR, 2)) = "XX" Then
                sFIRText = "FIR(s)"
            Else
                sFIRText = "FIR"
            End If

            ' The heading reserves 25 pt below itself so it does not end a page alone. The rows
            ' below always use the flight-group column layout.
            AddSectionHeadingNONApt(sFIRText & "   " & _sRlvtFIR, 25, sFlightRelevanceRef)

            sb.Append(sFIRText & " " & _sRlvtFIR & vbCrLf & vbCrLf)

            If sFlightRelevanceRef <> "" AndAlso sFlightRelevanceRef <> "N/A" Then
                sb.Append(vbCrLf & sFlightRelevanceRef)
            End If

            Dim sb2 As New System.Text.StringBuilder
            Dim boFirstNOTAMOnPg As Boolean = True

            Dim sErrorTextAreaTest As String
            Dim sCheckQCode As String = ""
            Dim sQCodeDescr As String = ""
            Dim sPadding As String = "                                                                                "
            Dim iPadLen As Int32 = Len(sPadding)

            For iNOTAM As Int32 = 0 To arrIncludedNOTAMs.Length - 1

                Dim drNOTAM As System.Data.DataRow = arrIncludedNOTAMs(iNOTAM)

                'CHECK THE QCODE, lookup in NOTAM description hashtable and add text label on new line
                sCheckQCode = drNOTAM(10)
                sQCodeDescr = GetQCodeDescription(sCheckQCode)

                If boFirstNOTAMOnPg = True Then
                    'START NEW NOTAM GROUP
                    sb2.Append(sPadding.Substring(0, iPadLen - Len(sQCodeDescr)))
                    sb2.Append(sQCodeDescr)
                    sb2.Append(vbCrLf)
                    boFirstNOTAMOnPg = False
                Else
                    'CONTINUE WITH NEXT NOTAM
                    sb2.Append(vbCrLf)
                    sb2.Append(sPadding.Substring(0, iPadLen - Len(sQCodeDescr)))
                    sb2.Append(sQCodeDescr)
                    sb2.Append(vbCrLf)

                End If

                If Left(drNOTAM(1), 10) <> "ERROR for " Then
                    sb2.Append(AddFlightRelevanceRefToNOTAM(drNOTAM(2), drNOTAM(4)))
                Else
                    sErrorTextAreaTest = arrIncludedNOTAMs(0)(2)
                    ' CASE DATABASE NOT FOUND
                    AddNoteTextArea_PgBreakHandled(sErrorTextAreaTest, TextAlign.Left, Font.HelveticaBold, CmykColor.Red, 10)
                    sb2.Append(vbCrLf & sErrorTextAreaTest & vbCrLf)
                End If

            Next

            AddNoteTextArea_PgBreakHandled(sb2.ToString, TextAlign.Left, Font.Courier, CmykColor.Black, 10)
            sb.Append(sb2.ToString)

        End If

        Return vbCrLf & sb.ToString

    End Function
#End Region

#Region "ICAO ATC"
    ''' <summary>
    ''' Places one bold Courier character in a form cell given in cm, nudged 0.13 cm right and 0.03
    ''' cm up, in a label 0.35 cm (9.9225 pt) wide. For example, X 1 cm lands at 1.13 × 28.35 =
    ''' 32.0355 pt.
    ''' </summary>
    Public Sub AddFullICAOATC_CharLabel(ByVal sChar As String, ByVal sgXCm As Single, ByVal sgYCm As Single)

        If g_boWorkingOnExistingMergeDocPgInsteadOfNewPageToAdd = False Then
            oPageToAdd.Elements.Add(New PageElements.Label(sChar, c_dCm2Pt * (sgXCm + 0.13), c_dCm2Pt * (sgYCm - 0.03), 0.35 * 28.35, 11, Font.CourierBold, 11, TextAlign.Left))
        Else
            g_oExistingMergeDocWorkPg.Elements.Add(New PageElements.Label(sChar, c_dCm2Pt * (sgXCm + 0.13), c_dCm2Pt * (sgYCm - 0.03), 0.35 * 28.35, 11, Font.CourierBold, 11, TextAlign.Left))
        End If

    End Sub
    ''' <summary>
    ''' Puts the check mark beside the chosen flight-rules box at fixed point coordinates; any other
    ''' rules value puts it at (0, 0). The label is 7 pt wide and 11 pt high.
    ''' </summary>
    Public Sub AddFullFAAATC_CheckMark(ByVal sFlightRules As String) ' ZapfDingbats "4" is a check mark
        Dim sgX As Single = 0
        Dim sgY As Single = 0
        Dim sgHeight As Single = 7
        Dim sCheckMark As String = "4"
        Select Case sFlightRules
            Case "VFR" : sgX = 37 : sgY = 98
            Case "IFR" : sgX = 37 : sgY = 108
            Case "DVFR" : sgX = 37 : sgY = 121
        End Select
        If g_boWorkingOnExistingMergeDocPgInsteadOfNewPageToAdd = False Then
            oPageToAdd.Elements.Add(New PageElements.Label(sCheckMark, sgX, sgY, sgHeight, 11, Font.ZapfDingbats, 9, TextAlign.Left))
        Else
            g_oExistingMergeDocWorkPg.Elements.Add(New PageElements.Label(sCheckMark, sgX, sgY, sgHeight, 11, Font.ZapfDingbats, 9, TextAlign.Left))
        End If
    End Sub

    ''' <summary>
    ''' Places measured text in a form at cm coordinates, with the same 0.13 / 0.03 cm nudge. The
    ''' width comes from the text measured at 11 pt, whatever sgFontSz is. Merge mode is cleared
    ''' first, so this draws on oPageToAdd and leaves the merge page for good.
    ''' </summary>
    Public Sub AddFullICAOATC_TextLabel(ByVal sText As String, ByVal sgXCm As Single, ByVal sgYCm As Single, ByVal sgHeight As Single, ByVal oFont As Font, ByVal sgFontSz As Single, ByVal oColor As CmykColor)
        g_boWorkingOnExistingMergeDocPgInsteadOfNewPageToAdd = False
        Dim sgLabelWidth As Single = oFont.GetTextWidth(sText, 11) + 1
        If g_boWorkingOnExistingMergeDocPgInsteadOfNewPageToAdd = False Then
            oPageToAdd.Elements.Add(New PageElements.Label(sText, c_dCm2Pt * (sgXCm + 0.13), c_dCm2Pt * (sgYCm - 0.03), sgLabelWidth, sgHeight, oFont, sgFontSz, TextAlign.Left, oColor))
        Else
            g_oExistingMergeDocWorkPg.Elements.Add(New PageElements.Label(sText, c_dCm2Pt * (sgXCm + 0.13), c_dCm2Pt * (sgYCm - 0.03), sgLabelWidth, sgHeight, oFont, sgFontSz, TextAlign.Left, oColor))
        End If
    End Sub

    ''' <summary>
    ''' ICAO Flight Plan TextArea element with sText content, positioned on the current page at sgXCm and sgYCm (given in cm) with width sgWidth.
    ''' </summary>
    ''' <param name="sText">Text of the field.</param>
    ''' <param name="sgXCm">Horizontal position in cm.</param>
    ''' <param name="sgYCm">Vertical position in cm.</param>
    ''' <param name="sgWidth">Width in cm of the place to receive the text.</param>
    ''' <returns>The overflow text that did not fit.</returns>
    Public Function AddFullICAOATC_TextArea(ByVal sText As String, ByVal sgXCm As Single, ByVal sgYCm As Single, ByVal sgWidth As Single, Optional ByVal fontSize As Single = 11) As String

        ' One 11 pt line high, so anything past the first line of the given width is returned as
        ' overflow for the caller to place elsewhere.
        Dim textarea As New PageElements.TextArea(sText, c_dCm2Pt * (sgXCm + 0.13), c_dCm2Pt * (sgYCm - 0.03), c_dCm2Pt * sgWidth, 11, Font.CourierBold, fontSize)

        If g_boWorkingOnExistingMergeDocPgInsteadOfNewPageToAdd = False Then
            oPageToAdd.Elements.Add(textarea)
        Else
            g_oExistingMergeDocWorkPg.Elements.Add(textarea)
        End If

        Return textarea.GetOverflowText

    End Function

    Public Function AddFullFAAATC_TextArea(ByVal sText As String, ByVal sgXCm As Single, ByVal sgYCm As Single, ByVal sgWidth As Single, ByVal sgHeight As Single) As String

        ' Width and height are both in cm. The text is fixed at 11 pt bold Courier, and the part
        ' that does not fit is returned.
        Dim textarea As New PageElements.TextArea(sText, c_dCm2Pt * (sgXCm + 0.13), c_dCm2Pt * (sgYCm - 0.03), c_dCm2Pt * sgWidth, c_dCm2Pt * sgHeight, Font.CourierBold, 11)

        If g_boWorkingOnExistingMergeDocPgInsteadOfNewPageToAdd = False Then
            oPageToAdd.Elements.Add(textarea)
        Else
            g_oExistingMergeDocWorkPg.Elements.Add(textarea)
        End If

        Return textarea.GetOverflowText

    End Function

#End Region

#Region "PDF CONTENT PAGE SCALED ARTICLE STYLE"
    ''' <summary>
    ''' Draws the Document into memory and rebuilds it at two pages per landscape sheet. An optional
    ''' bookmark goes on the first sheet, 40 pt above its top. Both callers run PrepareDocForOutput
    ''' first, so the open page is included.
    ''' </summary>
    Protected Function DynPdfDocHalfPgSz(Optional ByVal sBookMark As String = "") As Document
        Dim oDocScaled As New Document
        Dim stmDocAsStream As System.IO.MemoryStream
        stmDocAsStream = New System.IO.MemoryStream

        _oDoc.Draw(stmDocAsStream)

        oDocScaled = DocumentPagesHalfSized(stmDocAsStream)

        If sBookMark.Length > 0 Then
            Dim bkmarkPDFdoc As New PageElements.Bookmark(sBookMark, 0, -40)
            oDocScaled.Pages(0).Elements.Add(bkmarkPDFdoc)
        End If

        Return oDocScaled

    End Function

    ''' <summary>
    ''' Pairs source pages 1+2, 3+4 and so on onto landscape A4 sheets at 70% scale, the first page
    ''' shifted 200 pt left and the second 210 pt right; 5 pages give 3 sheets, the last holding one
    ''' page. An imported page whose reported height is 500 or less is rotated 90 degrees instead.
    ''' </summary>
    Protected Function DocumentPagesHalfSized(ByVal msOrgDocStream As System.IO.MemoryStream) As Document

        Dim oPdfMerge As New Merger.PdfDocument(msOrgDocStream)

        Dim oOutDoc As New Document

        For ctr As Integer = 1 To oPdfMerge.Pages.Count Step 2

            'Make a new landscape page with two scaled original pages on it
            Dim oNewPgWithArticlePg As New Page(PageSize.A4, ceTe.DynamicPDF.PageOrientation.Landscape)

            Dim oImportPgArt1AtTopLeftA4 As New Merger.ImportedPageData _
            (oPdfMerge.GetPage(ctr), -200, 0, 0.7)

            If oImportPgArt1AtTopLeftA4.Height > 500 Then
                oNewPgWithArticlePg.Elements.Add(oImportPgArt1AtTopLeftA4)
            Else
                Dim oImportPgArt1AtTopLeftA4_Land As New Merger.ImportedPageData _
                (oPdfMerge.GetPage(ctr), -200, 0, 0.7)
                oImportPgArt1AtTopLeftA4_Land.Angle = 90
                oNewPgWithArticlePg.Elements.Add(oImportPgArt1AtTopLeftA4_Land)

            End If

            ' An odd last page leaves the right half of its sheet empty.
            If ctr + 1 <= oPdfMerge.Pages.Count Then

                Dim oImportPgArt2UpperRightA4FoldingOvertheUpperPortion As New Merger.ImportedPageData _
                (oPdfMerge.GetPage(ctr + 1), 210, 0, 0.7)

                If oImportPgArt2UpperRightA4FoldingOvertheUpperPortion.Height > 500 Then
                    oNewPgWithArticlePg.Elements.Add(oImportPgArt2UpperRightA4FoldingOvertheUpperPortion)
                Else
                    Dim oImportPgArt2UpperRightA4FoldingOvertheUpperPortion_Land As New Merger.ImportedPageData _
                    (oPdfMerge.GetPage(ctr + 1), 210, 0, 0.7)
                    oImportPgArt2UpperRightA4FoldingOvertheUpperPortion_Land.Angle = 90
                    oNewPgWithArticlePg.Elements.Add(oImportPgArt2UpperRightA4FoldingOvertheUpperPortion_Land)

                End If

            End If

            oOutDoc.Pages.Add(oNewPgWithArticlePg)

        Next

        Return oOutDoc

    End Function
#End Region

#Region "PRIVATES/HELPERS"
    ''' <summary>
    ''' The collection is cleared after copying, so calling again never adds a page twice. In merge
    ''' mode the parked pages stay in the collection.
    ''' </summary>
    Private Sub AddPagesToDoc()

        'Adds the collected pages to the Dynamic PDF doc, unless work is carried out on an existing merge document

        If g_boWorkingOnExistingMergeDocPgInsteadOfNewPageToAdd = False Then

            For Each dpPg As Page In g_PagesToBeAdded
                _oDoc.Pages.Add(dpPg)
            Next

            g_PagesToBeAdded.Clear()

        End If

    End Sub

    ''' <summary>
    ''' Parks the open page, resets the cursor to the top left and builds a page in the chosen
    ''' format and orientation. Callers assign the result to oPageToAdd.
    ''' </summary>
    Private Function CreateNewPage() As Page

        g_iPgCtr += 1

        If oPageToAdd IsNot Nothing Then
            g_PagesToBeAdded.Add(oPageToAdd, "Page " & g_PagesToBeAdded.Count + 1)
        End If

        g_sgOnLnXPt = 0
        g_sgOnPgYPt = 0

        Dim pgs As PageSize
        Select Case g_PaperFormat
            Case PaperFormats.A4
                pgs = PageSize.A4
            Case PaperFormats.Letter
                pgs = PageSize.Letter
        End Select

        Dim pgo As ceTe.DynamicPDF.PageOrientation
        Select Case g_PageOrientation
            Case PageOrientations.Portrait
                pgo = ceTe.DynamicPDF.PageOrientation.Portrait
            Case PageOrientations.Landscape
                pgo = ceTe.DynamicPDF.PageOrientation.Landscape
        End Select

        ' The page starts with zero margins; SetPg then applies the left, top and bottom margins.
        Dim theNewPage As New Page(pgs, pgo, 0)

        SetPg(pgs, pgo, theNewPage)

        ' Overrides the width SetPg set, subtracting both margins, e.g. A4 portrait 592.515 −
        ' 25.515 − 25.515 = 541.485 pt.
        g_sgLnWPt = g_sgPgWPt - PageLeftMarginPt - PageRightMarginPt

        ' With numbering, 8 pt more is held back, so 789.5475 becomes 781.5475 pt on A4 portrait.
        If g_bPageNumbering = False Then
            g_sgColHPt = g_sgPgHPt - (PageTopMarginPt + PageBottomMarginPt)
        Else
            g_sgColHPt = g_sgPgHPt - (PageTopMarginPt + PageBottomMarginPt + 8)
        End If

        Return theNewPage

    End Function

    ''' <summary>
    ''' Sets the page width and height in points from the cm table, swapping the A4 or Letter values
    ''' for landscape, e.g. Letter portrait 21.59 × 28.35 = 612.0765 pt wide. It also sets the
    ''' page's left, top and bottom margins; the right margin is not set on the page.
    ''' </summary>
    Private Sub SetPg(ByRef RlvtPaperFormat As PageSize, ByRef RlvtPgOrient As ceTe.DynamicPDF.PageOrientation, ByRef objPage As Page)

        If RlvtPaperFormat = PageSize.A4 And RlvtPgOrient = ceTe.DynamicPDF.PageOrientation.Portrait Then
            g_sgPgWPt = c_sgPgWA4Por * c_dCm2Pt
            g_sgPgHPt = c_sgPgHA4Por * c_dCm2Pt
        End If

        If RlvtPaperFormat = PageSize.A4 And RlvtPgOrient = ceTe.DynamicPDF.PageOrientation.Landscape Then
            g_sgPgWPt = c_sgPgHA4Por * c_dCm2Pt
            g_sgPgHPt = c_sgPgWA4Por * c_dCm2Pt
        End If

        If RlvtPaperFormat = PageSize.Letter And RlvtPgOrient = ceTe.DynamicPDF.PageOrientation.Portrait Then
            g_sgPgWPt = c_sgPgWLetPor * c_dCm2Pt
            g_sgPgHPt = c_sgPgHLetPor * c_dCm2Pt
        End If

        If RlvtPaperFormat = PageSize.Letter And RlvtPgOrient = ceTe.DynamicPDF.PageOrientation.Landscape Then
            g_sgPgWPt = c_sgPgHLetPor * c_dCm2Pt
            g_sgPgHPt = c_sgPgWLetPor * c_dCm2Pt
        End If

        objPage.Dimensions.LeftMargin = PageLeftMarginPt
        objPage.Dimensions.TopMargin = PageTopMarginPt
        objPage.Dimensions.BottomMargin = PageBottomMarginPt
        g_sgLnWPt = g_sgPgWPt - PageLeftMarginPt
        g_sgColHPt = g_sgPgHPt - (PageTopMarginPt + PageBottomMarginPt)
    End Sub

    ''' <summary>
    ''' A right-aligned 8 pt bold label spanning the full line at the shared cursor Y, which
    ''' AddPageNumbering sets before its loop.
    ''' </summary>
    Private Sub AddPageNumberingTextArea(ByVal sText As String, ByRef RlvtPage As Page)

        Dim labelpgnbr As New PageElements.TextArea(
            sText, 0, g_sgOnPgYPt, g_sgLnWPt - 0, 8, Font.HelveticaBold, 8, TextAlign.Right, CmykColor.Black)

        RlvtPage.Elements.Add(labelpgnbr)

    End Sub

    ''' <summary>
    ''' Opens a page if needed, applies the pending advance and fits Courier text from the cursor,
    ''' returning whatever did not fit.
    ''' </summary>
    Private Function AddFixedWidthFontTextArea(ByVal sText As String, Optional ByVal sgFontSz As Single = 10, Optional ByVal boLineSpaceSituation As Boolean = False) As String

        If oPageToAdd Is Nothing Then
            oPageToAdd = CreateNewPage()
        End If

        StartNewLn()

        Dim sRest As String = FitTextAreaOnPg(
        sText, Font.Courier, sgFontSz, CmykColor.Black, False, 0, TextAlign.Left, boLineSpaceSituation)

        Return sRest

    End Function

    ''' <summary>
    ''' Measures the text at the width left on the line (required height + 1 pt, plus any extra) and
    ''' either draws it whole or handles the page end, which closes the page in every case. By
    ''' default the part that fits is drawn down to the column bottom and the rest returned. With
    ''' boStartOnNewPgIfNotRoomOnPresentPg, nothing is drawn and the whole text is returned with its
    ''' height queued. In a line-space situation nothing is drawn or returned.
    ''' </summary>
    Private Function FitTextAreaOnPg(ByVal sText As String, ByVal oFont As Font, ByVal sgFontSize As Single, ByVal oTextColor As CmykColor,
                                     Optional ByVal boStartOnNewPgIfNotRoomOnPresentPg As Boolean = False, Optional ByVal iExtraPixelHeightRequired As Int16 = 0, Optional ByVal oAlign As TextAlign = TextAlign.Left, Optional ByVal boLineSpaceSituation As Boolean = False) As String
        ' ADD TEXT, BREAKING AT END OF PAGE; RETURNS THE TEXT THAT DID NOT FIT

        Dim sgTmpTextAreaHgt As Single = (New PageElements.TextArea(sText, 0, 0, g_sgLnWPt - g_sgOnLnXPt, sgFontSize, oFont, sgFontSize)).GetRequiredHeight + 1
        ' The extra height affects only the fit test and is removed before the height is queued: a
        ' 13 pt heading with 25 extra needs 38 pt of room but moves the cursor 13 pt.
        sgTmpTextAreaHgt += iExtraPixelHeightRequired
        Dim sRest As String

        ' If the text cannot be added on the current page...
        If g_sgOnPgYPt + sgTmpTextAreaHgt > g_sgColHPt Then

            ' Any overflow leaves the existing merge-document page for good, once the part that
            ' fits has been drawn on it.

            ' TRY TO ADD AS MUCH OF THIS BLOCK AS POSSIBLE TO CURRENT PAGE and start rest on new page
            Dim theSwitchColArea As New PageElements.TextArea(sText, g_sgOnLnXPt, g_sgOnPgYPt, g_sgLnWPt - g_sgOnLnXPt, g_sgColHPt - g_sgOnPgYPt, oFont, sgFontSize, oAlign, oTextColor)
            ' The overflow is read from an area ending exactly at the column bottom, so the
            ' returned text is what did not fit on this page.
            sRest = theSwitchColArea.GetOverflowText

            'IF IT IS OK TO ONLY ADD A PART OF THIS ONE NOW
            If boStartOnNewPgIfNotRoomOnPresentPg = False And boLineSpaceSituation = False Then

                If g_boWorkingOnExistingMergeDocPgInsteadOfNewPageToAdd = False Then
                    oPageToAdd.Elements.Add(theSwitchColArea)
                Else
                    g_oExistingMergeDocWorkPg.Elements.Add(theSwitchColArea)
                End If

                g_sgAdvanceVertical = 0

            End If

            ' BUT IF NOT...
            If boStartOnNewPgIfNotRoomOnPresentPg = True Then

                ' Queued so that, after the caller draws the text at the top of a new page, the
                ' next StartNewLn moves below it.
                g_sgTextAreaHeightRequired = sgTmpTextAreaHgt - iExtraPixelHeightRequired
                g_sgAdvanceVertical = g_sgTextAreaHeightRequired

                sRest = sText

            End If

            'LINESPACE SITUATION: NEITHER ADD ANYTHING NOR ADVANCE
            If boLineSpaceSituation = True Then

                g_sgTextAreaHeightRequired = 0
                g_sgAdvanceVertical = g_sgTextAreaHeightRequired
                sRest = ""

            End If

            ' The page is parked and oPageToAdd cleared, so the next drawing call creates a fresh
            ' page; on a merge page, merge mode ends instead.
            If g_boWorkingOnExistingMergeDocPgInsteadOfNewPageToAdd = False Then
                g_PagesToBeAdded.Add(oPageToAdd, "Page " & g_PagesToBeAdded.Count + 1)
            Else
                g_boWorkingOnExistingMergeDocPgInsteadOfNewPageToAdd = False
            End If
            oPageToAdd = Nothing

        Else 'THE TEXT BLOCK FITS ON THIS PAGE

            g_sgTextAreaHeightRequired = sgTmpTextAreaHgt - iExtraPixelHeightRequired

            ' Line space: a single space is drawn, but the area keeps the height measured from the
            ' multi-line placeholder.
            If boLineSpaceSituation = True Then
                sText = " "
            End If

            Dim lnsptextarea As New PageElements.TextArea(sText, g_sgOnLnXPt, g_sgOnPgYPt, g_sgLnWPt - g_sgOnLnXPt, g_sgTextAreaHeightRequired, oFont, sgFontSize, oAlign, oTextColor)

            If g_boWorkingOnExistingMergeDocPgInsteadOfNewPageToAdd = False Then
                oPageToAdd.Elements.Add(lnsptextarea)
            Else
                g_oExistingMergeDocWorkPg.Elements.Add(lnsptextarea)
            End If

            g_sgAdvanceVertical = g_sgTextAreaHeightRequired 'add the height to be allocated at end of current line to next line

            sRest = ""

        End If

        Return sRest

    End Function

    ''' <summary>
    ''' Note text in any font and alignment, flowed from the cursor; returns the part that did not
    ''' fit on this page.
    ''' </summary>
    Private Function AddNoteTextArea(ByVal sText As String, ByVal oAlign As TextAlign, ByVal oFont As Font, ByVal oTextColor As CmykColor, Optional ByVal sgFontSize As Single = 8) As String

        If oPageToAdd Is Nothing Then
            oPageToAdd = CreateNewPage()
        End If

        StartNewLn()

        Dim sRest As String = FitTextAreaOnPg(
        sText, oFont, sgFontSize, oTextColor, False, 0, oAlign)

        Return sRest

    End Function

    ''' <summary>
    ''' AddNoteTextArea with a left indent in pt and a right indent in cm.
    ''' </summary>
    Private Function AddIndentedNoteTextArea(ByVal sText As String, ByVal oAlign As TextAlign, ByVal oFont As Font, ByVal oTextColor As CmykColor, ByVal sgIndentation As Single, ByVal sgFontSize As Single, ByVal sgRightIndentCm As Single) As String

        If oPageToAdd Is Nothing Then
            oPageToAdd = CreateNewPage()
        End If

        StartNewLn()

        ' The indent is in points from the cursor X and the right indent in cm, e.g. indent 120
        ' with no right indent gives an area 421.485 pt wide on A4 portrait.
        Return FitIndentedTextAreaOnPg(sText, oFont, sgFontSize, oTextColor, sgIndentation, False, 0, oAlign, sgRightIndentCm)

    End Function

    ''' <summary>
    ''' Same page-end handling as FitTextAreaOnPg, with a left indent in points and a right indent
    ''' in cm narrowing the area, and without the line-space mode.
    ''' </summary>
    Private Function FitIndentedTextAreaOnPg(ByVal sText As String, ByVal oFont As Font, ByVal sgFontSize As Single, ByVal oTextColor As CmykColor, ByVal sgIndentation As Single,
                                             Optional ByVal boStartOnNewPgIfNotRoomOnPresentPg As Boolean = False, Optional ByVal iExtraPixelHeightRequired As Int16 = 0, Optional ByVal oAlign As TextAlign = TextAlign.Left, Optional ByVal sgRightIndentCm As Single = 0) As String

        'Returns the rest of the text block that did not fit, or the full text block if a new page must be started.
        Dim sgTmpTextAreaHgt As Single = (New PageElements.TextArea(sText, sgIndentation, 0, (g_sgLnWPt - (g_sgOnLnXPt + sgIndentation) - (sgRightIndentCm * c_dCm2Pt)), sgFontSize, oFont, sgFontSize)).GetRequiredHeight + 1
        sgTmpTextAreaHgt += iExtraPixelHeightRequired

        Dim sRest As String

        ' If the text cannot be added on the current page...
        If g_sgOnPgYPt + sgTmpTextAreaHgt > g_sgColHPt Then

            ' TRY TO ADD AS MUCH OF THIS BLOCK AS POSSIBLE TO CURRENT PAGE and start rest on new page
            Dim theSwitchColArea As New PageElements.TextArea(
                sText, g_sgOnLnXPt + sgIndentation, g_sgOnPgYPt, (g_sgLnWPt - (g_sgOnLnXPt + sgIndentation) - (sgRightIndentCm * c_dCm2Pt)), g_sgColHPt - g_sgOnPgYPt, oFont, sgFontSize, oAlign, oTextColor)

            sRest = theSwitchColArea.GetOverflowText

            If boStartOnNewPgIfNotRoomOnPresentPg = False Then

                If g_boWorkingOnExistingMergeDocPgInsteadOfNewPageToAdd = False Then
                    oPageToAdd.Elements.Add(theSwitchColArea)
                Else
                    g_oExistingMergeDocWorkPg.Elements.Add(theSwitchColArea)
                End If

                g_sgAdvanceVertical = 0

            Else

                g_sgTextAreaHeightRequired = sgTmpTextAreaHgt - iExtraPixelHeightRequired
                g_sgAdvanceVertical = g_sgTextAreaHeightRequired

                sRest = sText

            End If

            If g_boWorkingOnExistingMergeDocPgInsteadOfNewPageToAdd = False Then
                g_PagesToBeAdded.Add(oPageToAdd, "Page " & g_PagesToBeAdded.Count + 1)
            Else
                g_boWorkingOnExistingMergeDocPgInsteadOfNewPageToAdd = False
            End If

            oPageToAdd = Nothing

        Else 'THE TEXT BLOCK FITS ON THIS PAGE

            g_sgTextAreaHeightRequired = sgTmpTextAreaHgt - iExtraPixelHeightRequired

            Dim boxedtextarea As New PageElements.TextArea(
                 sText, g_sgOnLnXPt + sgIndentation, g_sgOnPgYPt, (g_sgLnWPt - (g_sgOnLnXPt + sgIndentation) - (sgRightIndentCm * c_dCm2Pt)), g_sgTextAreaHeightRequired, oFont, sgFontSize, oAlign, oTextColor)

            If g_boWorkingOnExistingMergeDocPgInsteadOfNewPageToAdd = False Then
                oPageToAdd.Elements.Add(boxedtextarea)
            Else
                g_oExistingMergeDocWorkPg.Elements.Add(boxedtextarea)
            End If

            g_sgAdvanceVertical = g_sgTextAreaHeightRequired 'add the height to be allocated at end of current line to next line

            sRest = ""

        End If

        Return sRest

    End Function

    ''' <summary>
    ''' Adds section heading for given Airport with 10 pt font size.
    ''' </summary>
    ''' <param name="eSectionHeadingType">
    ''' The <see cref="SectionHeadingType">Section Heading type</see>: Departure, Destination, Alternate, Adequate, Flight Group or EROPS alternate Airport section.</param>
    ''' <param name="oRelevantAirport">
    ''' The Airport object that the added text relates to.</param>
    ''' <param name="boHeadingAlone">
    ''' (Default False) When <b>True</b>, no extra height is reserved below the heading.</param>
    ''' <param name="sTextForNoDataFound">A text to append when no relevant information was found.</param>
    ''' <returns>Returns the Airport Section Heading as a string.</returns>
    ''' <remarks>
    ''' In a "Flight Group" situation (outside WX sections) the airport codes, name and runways are taken from the string arguments instead of the Airport object.
    ''' </remarks>
    Private Function AddSectionHeadingForApt(ByVal eSectionHeadingType As SectionHeadingType,
                                             ByVal oRelevantAirport As Airport, Optional ByVal boHeadingAlone As Boolean = False,
                                             Optional ByVal sTextForNoDataFound As String = "", Optional ByVal sFlightRelevanceRef As String = "N/A",
                                             Optional ByVal iPresentationOrder As Integer = 0, Optional ByVal sICAO As String = "",
                                             Optional ByVal sIATA As String = "N/A", Optional ByVal sAptName As String = "", Optional ByVal sAptRwyList As String = "N/A",
                                             Optional ByVal boWX As Boolean = False, Optional ByVal iExtraPixelHeightRequired As Int32 = 0) As String
        ' Opens a page if none is open, including in merge mode.
        If oPageToAdd Is Nothing Then
            oPageToAdd = CreateNewPage()
        End If

        StartNewLn()

        Dim sFullSectHeading As String
        Dim sHeadingText As String
        Dim sgSectionHeadingColumnWidth As Single = 100
        ' The heading text is measured and drawn from X 100, to the right of a 100 pt column that
        ' holds the section label.
        g_sgOnLnXPt = sgSectionHeadingColumnWidth

        Dim sMainHeadingText As String
        Dim sRest As String

        Select Case eSectionHeadingType
            Case SectionHeadingType.DepartureAirport : sMainHeadingText = "Departure airport"
            Case SectionHeadingType.DestinationAirport : sMainHeadingText = "Destination airport"
            Case SectionHeadingType.AlternateAirport : sMainHeadingText = "Alternate airport"
            Case SectionHeadingType.AdequateAirport : sMainHeadingText = "Adequate airport"
            Case SectionHeadingType.FlightGroup : sMainHeadingText = "Flight group apt"
            Case SectionHeadingType.EROPSAltApt : sMainHeadingText = "EROPS/ETOPS alt apt"
        End Select

        'In a Flight Group situation, all airports except adequate airports are listed as flight group airports
        If g_boFlightGroup And sMainHeadingText <> "Adequate airport" Then
            sMainHeadingText = "Flight group apt"
        End If

        ' Codes, name and runways come from the Airport object outside flight-group mode or for
        ' weather sections, and from the string arguments otherwise; oRelevantAirport may be
        ' Nothing only in that last case.
        If Not g_boFlightGroup OrElse boWX Then
            sHeadingText = oRelevantAirport.ICAO & " - " & oRelevantAirport.IATA & " - " & oRelevantAirport.Name & "     RWY  " & oRelevantAirport.RWYList
        Else
            ' in flight group mode, these data are given as arguments
            sHeadingText = sICAO & " - " & sIATA & " - " & sAptName & "     RWY  " & sAptRwyList
        End If

        If sTextForNoDataFound <> "" Then
            sHeadingText &= sTextForNoDataFound
        End If

        ' A heading followed by content reserves 10 pt plus the extra height below it, e.g. 25 pt
        ' when the NOTAM callers pass 15. A heading standing alone reserves nothing.
        If boHeadingAlone = False Then
            sRest = FitTextAreaOnPg(
                sHeadingText, Font.HelveticaBold, 10, CmykColor.Black, True, CShort(10 + iExtraPixelHeightRequired), TextAlign.Left)
        Else
            sRest = FitTextAreaOnPg(
                sHeadingText, Font.HelveticaBold, 10, CmykColor.Black, True, 0, TextAlign.Left)
        End If

        ' No room: the fit routine drew nothing and closed the page, so the label and the heading
        ' are both drawn at the top of a new page, the heading with the measured height. That
        ' height stays queued for the next line.
        If sRest <> "" Then
            oPageToAdd = CreateNewPage()
            g_sgOnLnXPt = 0
            Dim labelhead3 As New PageElements.TextArea(
             sMainHeadingText, g_sgOnLnXPt, g_sgOnPgYPt, sgSectionHeadingColumnWidth, 10, Font.HelveticaBold, 10)
            oPageToAdd.Elements.Add(labelhead3)
            g_sgOnLnXPt += sgSectionHeadingColumnWidth
            Dim labelpdffile As New PageElements.TextArea(sHeadingText, g_sgOnLnXPt, g_sgOnPgYPt, g_sgLnWPt - g_sgOnLnXPt, g_sgTextAreaHeightRequired, Font.HelveticaBold, 10)
            oPageToAdd.Elements.Add(labelpdffile)

        Else
            ' Room: the fit routine has already drawn the heading text at X 100, so only the label
            ' in the left column is added.
            g_sgOnLnXPt = 0
            Dim labelhead1 As New PageElements.TextArea(
                sMainHeadingText, g_sgOnLnXPt, g_sgOnPgYPt, sgSectionHeadingColumnWidth, 10, Font.HelveticaBold, 10)
            oPageToAdd.Elements.Add(labelhead1)

        End If

        ' The returned text ends with a colon, except for the two no-data headings.
        If InStr(sHeadingText, "No relevant NOTAMs found") <> 0 Or
            InStr(sHeadingText, "No SA, FC or FT found") <> 0 Then
            sFullSectHeading = sMainHeadingText & " " & sHeadingText
        Else
            sFullSectHeading = sMainHeadingText & " " & sHeadingText & ":"
        End If

        ' Flight-group no-data heading: the relevance reference goes right-aligned on the next
        ' line, raised 3 pt, and is added to the returned text.
        If g_boFlightGroup Then
            If InStr(sTextForNoDataFound, "No relevant NOTAMs found") <> 0 Then
                g_sgOnPgYPt -= 3
                AddNoteTextArea(sFlightRelevanceRef & "     ",
                                TextAlign.Right, Font.Courier, CmykColor.Black, 10)
                sFullSectHeading &= vbCrLf & sFlightRelevanceRef
            End If
        End If
        Return sFullSectHeading

    End Function

    ''' <summary>
    ''' Writes the two-letter prefix at the start of a new line, then the report text on the same
    ''' line from X 25, continuing onto new pages while text remains.
    ''' </summary>
    Private Sub AddWXReportTextAreas_PgBreakHandled(ByVal eWXReportType As WXReportType, ByVal sWXText As String)
        ' THE WX REPORT TYPE PREFIX IS ADDED ONCE, THEN THE REPORT TEXT IS ADDED AFTER IT, CONTINUING ON NEW PAGES AS NEEDED
        Dim sWXPrefix As String
        Select Case eWXReportType
            Case WXReportType.SA : sWXPrefix = "SA"
            Case WXReportType.FC : sWXPrefix = "FC"
            Case WXReportType.FT : sWXPrefix = "FT"
        End Select

        ' The prefix call returns Nothing, which compares equal to "" in Visual Basic, so the
        ' repeated call is not made.
        Dim sSource As String = AddWXReportTextArea(sWXPrefix, "N/A", False)
        If sSource <> "" Then
            AddWXReportTextArea(sWXPrefix, "N/A", False)
        End If
        ' The prefix queues no advance, so the report text starts on the prefix's line, 25 pt in.
        g_sgOnLnXPt = 25

        ' NOW ADD THE ACTUAL TEXT, checking for overflow text
        sSource = AddWXReportTextArea(sWXPrefix, sWXText, True)
        If sSource <> "" Then
            While sSource <> ""
                g_sgOnLnXPt = 25
                sSource = AddWXReportTextArea(sWXPrefix, sSource, True)
            End While
        End If

    End Sub

    ''' <summary>
    ''' With the prefix flag False, draws only the prefix in a 49 × 10 pt Courier area on a new
    ''' line, starting a new page when 10 pt does not fit. With it True, fits the report text at the
    ''' current cursor without starting a new line.
    ''' </summary>
    Private Function AddWXReportTextArea(ByVal sWXReportType As String, ByVal sWXText As String, Optional ByVal boWXReportTypePrefixAlreadyAdded As Boolean = False) As String
        If oPageToAdd Is Nothing Then
            oPageToAdd = CreateNewPage()
        End If

        If Not boWXReportTypePrefixAlreadyAdded Then
            'STARTS ON A NEW LINE

            StartNewLn()

            If g_sgOnPgYPt + 10 > g_sgColHPt Then
                oPageToAdd = CreateNewPage()
            End If

            Dim labelWX As New PageElements.TextArea(
                        sWXReportType, g_sgOnLnXPt, g_sgOnPgYPt, 49, 10, Font.Courier, 10)

            oPageToAdd.Elements.Add(labelWX)
            Return Nothing

        End If

        Return FitTextAreaOnPg(sWXText, Font.Courier, 10, CmykColor.Black, False, 0, TextAlign.Left)

    End Function

    ''' <summary>
    ''' Draws the link text in an area as wide as the text plus 1 pt and underlines it: at 8 pt the
    ''' underline is 1 pt below the text and 0.5 pt thick, otherwise 0.5 pt below and 0.3 pt thick.
    ''' A clickable URL area is added only when links are enabled. Returns the text width.
    ''' </summary>
    Private Function AddLink(ByVal x As Single, ByVal y As Single, ByVal sNOTAMId As String, ByVal sLinkURL As String, Optional ByVal sgFontSz As Single = 8) As Single
        Dim oFont As Font = Font.Helvetica
        Dim sgTextOnLn As Single = oFont.GetTextWidth(sNOTAMId, sgFontSz) + 1

        Dim oLinkColor As CmykColor
        If g_boLinksToExcludedNOTAMs = True Then
            oLinkColor = CmykColor.Blue
        Else
            oLinkColor = CmykColor.Black
        End If
        ' link text
        Dim txt1 As New PageElements.TextArea(sNOTAMId, x, y, sgTextOnLn, 8, oFont, sgFontSz, TextAlign.Left, oLinkColor)
        Dim line1 As PageElements.Line
        If sgFontSz = 8 Then
            line1 = New PageElements.Line(x + 0.5, y + sgFontSz + 1, x + sgTextOnLn - 0.5, (y + sgFontSz + 1), 0.5, oLinkColor)
        Else
            line1 = New PageElements.Line(x, y + sgFontSz + 0.5, x + sgTextOnLn - 1, (y + sgFontSz + 0.5), 0.3, oLinkColor)
        End If

        oPageToAdd.Elements.Add(txt1) 'add the link text
        oPageToAdd.Elements.Add(line1) 'add the underline
        If g_boLinksToExcludedNOTAMs = True Then
            Dim oDocLink As New PageElements.Link(
                x, y, Font.Helvetica.GetTextWidth(sNOTAMId, sgFontSz) + 1, sgFontSz + 2, New UrlAction(sLinkURL))
            oPageToAdd.Elements.Add(oDocLink)
        End If

        Return sgTextOnLn
    End Function

    ''' <summary>
    ''' Unknown values give Nothing.
    ''' </summary>
    Private Function GetDpfFont(ByVal dpfFontName As dpfFontNames) As Font
        Dim dpfFont As Font
        Select Case dpfFontName
            Case dpfFontNames.Helvetica
                dpfFont = Font.Helvetica
            Case dpfFontNames.HelveticaBold
                dpfFont = Font.HelveticaBold
            Case dpfFontNames.Courier
                dpfFont = Font.Courier
            Case dpfFontNames.CourierBold
                dpfFont = Font.CourierBold
            Case Else
                dpfFont = Nothing
        End Select
        Return dpfFont
    End Function

    Private Function GetDpfAlign(ByVal dpfAlign As dpfAlignOptions) As TextAlign
        Dim dpfAlignVal As TextAlign
        Select Case dpfAlign
            Case dpfAlignOptions.Left
                dpfAlignVal = TextAlign.Left
            Case dpfAlignOptions.Right
                dpfAlignVal = TextAlign.Right
            Case dpfAlignOptions.Center
                dpfAlignVal = TextAlign.Center
        End Select
        Return dpfAlignVal
    End Function

    ''' <summary>
    ''' Centre of the current character cell: half of g_dChrW right of X and half the font size
    ''' below Y, e.g. (X + 3.3, Y + 5.5) at 11 pt.
    ''' </summary>
    Private Sub BoxDrawChar_GetCtr(ByRef x1 As Single, ByRef y1 As Single)
        x1 = g_sgOnLnXPt + (g_dChrW / 2)
        y1 = g_sgOnPgYPt + (g_dFontSzPt / 2)
    End Sub

    ''' <summary>
    ''' Draws a vertical half-stroke from the cell centre to the top (boUpwardFromCtr) or bottom
    ''' edge, reaching past the edge by the overlap. The start is pushed half a stroke thickness
    ''' past the centre to meet a horizontal stroke. For a double line, the left or right member
    ''' shifts X by one thickness, and its start is trimmed back by 1.2 thicknesses, or pushed
    ''' forward with boExtendedDoubleLnPart; boUnbrokenQuadrantDoubleLnPart skips that adjustment.
    ''' </summary>
    Private Sub BoxDrawChar_AddVertiLnPart(ByVal sgVertiOverlapAdjust As Single, ByVal sgHorizOverlapAdjust As Single, ByVal sgVLT As Single, ByVal sgHLT As Single, ByVal oLnColor As CmykColor,
                                     Optional ByVal boUpwardFromCtr As Boolean = False, Optional ByVal boLeftCharHalf As Boolean = False, Optional ByVal boRightCharHalf As Boolean = False,
                                           Optional ByVal boUnbrokenQuadrantDoubleLnPart As Boolean = False, Optional ByVal boExtendedDoubleLnPart As Boolean = False)
        Dim x1 As Single
        Dim y1 As Single
        BoxDrawChar_GetCtr(x1, y1)
        Dim sgX2 As Single
        Dim sgY2 As Single
        Dim dHorizHalf As Double = 1.2 * sgHLT
        If boUpwardFromCtr = True Then
            ' Example at 11 pt with Y 0: the upward end is at 0 − 0.99 and the start at 5.5 +
            ' 0.355 = 5.855.
            sgY2 = y1 - (g_dFontSzPt / 2) - sgVertiOverlapAdjust
            y1 += (sgHLT / 2)
            If (boLeftCharHalf Or boRightCharHalf) And Not boUnbrokenQuadrantDoubleLnPart Then
                If boExtendedDoubleLnPart = False Then
                    y1 = y1 - dHorizHalf
                Else
                    y1 = y1 + dHorizHalf
                End If
            End If

            If boLeftCharHalf = True Then x1 -= sgVLT
            If boRightCharHalf = True Then x1 += sgVLT
        Else
            sgY2 = y1 + (g_dFontSzPt / 2) + sgVertiOverlapAdjust
            y1 -= (sgHLT / 2)
            If (boLeftCharHalf Or boRightCharHalf) And Not boUnbrokenQuadrantDoubleLnPart Then
                If boExtendedDoubleLnPart = False Then
                    y1 = y1 + dHorizHalf
                Else
                    y1 = y1 - dHorizHalf
                End If
            End If
            If boLeftCharHalf = True Then x1 -= sgVLT
            If boRightCharHalf = True Then x1 += sgVLT
        End If

        sgX2 = x1
        Dim l As New PageElements.Line(
            x1, y1, sgX2, sgY2, sgVLT, oLnColor)
        oPageToAdd.Elements.Add(l)
    End Sub

    ''' <summary>
    ''' Horizontal counterpart: from the centre to the left or right cell edge, reaching past it by
    ''' a quarter of the sideways overlap on the left and three quarters on the right. Upper or
    ''' lower members of a double line move Y by 1.2 thicknesses; unless
    ''' boUnbrokenQuadrantDoubleLnPart is set, their start is trimmed back by one thickness, or
    ''' pushed forward with boExtendedDoubleLnPart.
    ''' </summary>
    Private Sub BoxDrawChar_AddHorizLnPart(ByVal sgHorizOverlapAdjust As Single, ByVal sgVLT As Single, ByVal sgHLT As Single, ByVal oLnColor As CmykColor,
                                     Optional ByVal boLeftwardFromCtr As Boolean = False, Optional ByVal boUpperCharHalf As Boolean = False, Optional ByVal boLowerCharHalf As Boolean = False,
                                            Optional ByVal boUnbrokenQuadrantDoubleLnPart As Boolean = False, Optional ByVal boExtendedDoubleLnPart As Boolean = False)
        Dim x1 As Single
        Dim y1 As Single
        BoxDrawChar_GetCtr(x1, y1)
        Dim sgX2 As Single
        Dim sgY2 As Single
        Dim dVertiHalf As Double = sgVLT
        If boLeftwardFromCtr = True Then
            sgX2 = x1 - (g_dChrW / 2) - sgHorizOverlapAdjust * 0.25
            If (boUpperCharHalf Or boLowerCharHalf) And Not boUnbrokenQuadrantDoubleLnPart Then
                If boExtendedDoubleLnPart = False Then
                    x1 = x1 - dVertiHalf
                Else
                    x1 = x1 + dVertiHalf
                End If
            End If
            If boUpperCharHalf = True Then y1 = y1 - (1.2 * sgHLT)
            If boLowerCharHalf = True Then y1 = y1 + (1.2 * sgHLT)

        Else
            ' Example at 11 pt with X 0: the right end is at 3.3 + 3.3 + 0.3465 = 6.9465.
            sgX2 = x1 + (g_dChrW / 2) + sgHorizOverlapAdjust * 0.75
            If (boUpperCharHalf Or boLowerCharHalf) And Not boUnbrokenQuadrantDoubleLnPart Then
                If boExtendedDoubleLnPart = False Then
                    x1 = x1 + dVertiHalf
                Else
                    x1 = x1 - dVertiHalf
                End If
            End If
            If boUpperCharHalf = True Then y1 = y1 - (1.2 * sgHLT)
            If boLowerCharHalf = True Then y1 = y1 + (1.2 * sgHLT)

        End If

        sgY2 = y1
        Dim l As New PageElements.Line(
            x1, y1, sgX2, sgY2, sgHLT, oLnColor)
        oPageToAdd.Elements.Add(l)

    End Sub

    ''' <summary>
    ''' Draws a rectangle at point coordinates in the chosen gray, filled with the same colour when
    ''' boFill is set; None returns without drawing. Always targets oPageToAdd.
    ''' </summary>
    Private Sub BoxDraw_AddBox(ByVal sgX As Single, ByVal sgY As Single, ByVal sgW As Single, ByVal sgH As Single, Optional ByVal eColor As BoxDrawGrayScale = BoxDrawGrayScale.Black, Optional ByVal boFill As Boolean = False)

        Dim oLnColor As CmykColor
        Dim oBoxDrawChar As PageElements.Rectangle

        Select Case eColor
            Case BoxDrawGrayScale.DarkShade : oLnColor = CmykColor.DarkGray
            Case BoxDrawGrayScale.LightShade : oLnColor = CmykColor.LightGrey
            Case BoxDrawGrayScale.MediumShade : oLnColor = CmykColor.Gray
            Case BoxDrawGrayScale.None : Exit Sub
            Case Else : oLnColor = CmykColor.Black
        End Select

        If boFill = False Then
            oBoxDrawChar = New PageElements.Rectangle(
        sgX, sgY, sgW, sgH, oLnColor)
        Else
            oBoxDrawChar = New PageElements.Rectangle(
        sgX, sgY, sgW, sgH, oLnColor, oLnColor)
        End If

        oPageToAdd.Elements.Add(oBoxDrawChar)

    End Sub

    ''' <summary>
    ''' Places the reference so it ends at column 90 of the first line. With a 30-character first
    ''' line and "II": 85 − 32 = 53, plus 5 gives 58 spaces, and 30 + 58 + 2 = 90. A first line too
    ''' long for that gets fewer spaces or none. The rest of the NOTAM is taken from the end of its
    ''' first line.
    ''' </summary>
    Private Function AddFlightRelevanceRefToNOTAM(ByVal sNOTAMTextToShow As String, ByVal sFlightRelevanceRef As String) As String
        'PLACES THE FLIGHT RELEVANCE REFERENCE AT THE END OF THE FIRST LINE OF THE NOTAM

        Dim iLfPos As Integer = InStr(sNOTAMTextToShow, vbLf)
        ' LF is used as the line break only when it comes before a CR; otherwise CR is used if
        ' present, so CRLF text splits at the CR. Text with only LF breaks, or no breaks, is
        ' treated as a single first line with an empty rest.
        Dim iCrPos As Integer = InStr(sNOTAMTextToShow, vbCr)
        Dim sLineBreak As String
        If (iLfPos < iCrPos) And iLfPos <> 0 Then
            sLineBreak = vbLf
        ElseIf iCrPos <> 0 Then
            sLineBreak = vbCr
        End If

        Dim sFirstLine As String = sNOTAMTextToShow
        If sLineBreak <> "" Then sFirstLine = Left(sNOTAMTextToShow, InStr(sNOTAMTextToShow, sLineBreak) - 1)
        Dim sRestOfNOTAM As String = Mid(sNOTAMTextToShow, Len(sFirstLine) + 1)
        sFlightRelevanceRef = ArabicToRomanFlightRelevanceRef(sFlightRelevanceRef)
        Dim iPadding As Integer = 85 - (Len(sFirstLine) + Len(sFlightRelevanceRef))
        Dim sb As New System.Text.StringBuilder
        With sb
            .Append(sFirstLine)
            For c As Integer = 1 To iPadding + 5
                sb.Append(" ")
            Next
            .Append(sFlightRelevanceRef)
            .Append(sRestOfNOTAM)
        End With
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Replaces digits one at a time: each of 1 to 7 becomes its numeral, and multi-digit values
    ''' merge, e.g. "12" becomes "III"; 0, 8 and 9 stay as digits. No replacement produces a digit,
    ''' so the order of the replacements does not matter.
    ''' </summary>
    Private Function ArabicToRomanFlightRelevanceRef(ByVal sFlightRelevanceRef As String) As String
        sFlightRelevanceRef = Replace(sFlightRelevanceRef, "1", "I")
        sFlightRelevanceRef = Replace(sFlightRelevanceRef, "2", "II")
        sFlightRelevanceRef = Replace(sFlightRelevanceRef, "3", "III")
        sFlightRelevanceRef = Replace(sFlightRelevanceRef, "4", "IV")
        sFlightRelevanceRef = Replace(sFlightRelevanceRef, "5", "V")
        sFlightRelevanceRef = Replace(sFlightRelevanceRef, "6", "VI")
        sFlightRelevanceRef = Replace(sFlightRelevanceRef, "7", "VII")
        Return sFlightRelevanceRef
    End Function

    Private Function ImportPage(ByVal sFilePath As String, ByVal iPageNumber As Int16) As Page
        ' A NEW PAGE BASED ON AN EXISTING PDF FILE, TO BE ADDED LATER TO THE g_PagesToBeAdded COLLECTION
        Return New Merger.ImportedPage(sFilePath, iPageNumber)
    End Function
#End Region

End Class
