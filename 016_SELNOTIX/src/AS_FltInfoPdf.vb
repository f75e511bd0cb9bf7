' Builds one flight-information PDF item into the AS_PdfDoc held in g_oFlightInfoDoc. The chosen
' constructor sets the item type and its inputs and then calls CreateItemType, which dispatches to
' one Create…PdfDoc method; the caller reads the result through OutputByteArray or
' OutputDynPdfDoc. Flight rows come from flight logs through GetDataNeeded, or, for ad hoc ATC
' forms, from a parameter hashtable turned into a one-row table. The text and flight-log items
' parse a marked-up text source character by character, using fields as shared parser state, and
' gather runs of same-type characters into areas drawn as labels or box-drawing glyphs, with
' escape-led format codes for bold and shade and asterisk-led codes for images. The ATC forms
' stamp field values at fixed positions on a template PDF page, and most items also append a
' plain-text copy to g_sbLogText.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading
Imports SelnoTix.FlightPlanning
Imports SelnoTix.Legacy
Imports ceTe.DynamicPDF

''' <summary>
''' Each constructor with parameters builds its whole item at once, so such an instance holds one
''' finished document. The parameterless constructor builds nothing until ConstructShortATC is
''' called. Dispose releases the DataSet and DataTables the instance holds.
''' </summary>
Public Class AS_FltInfoPdf
    Implements IDisposable

    'Notes for adding a new info item to AS_FltInfoPdf:
    '        - Add new enumeration to ItemTypes
    '        - If flight group flight or sub flight advisable for item, revise GetDataNeeded
    '        - Add revisions to new Select Case block in CreateItemType
    '        - Create Create****PdfDoc method

#Region " Property strings "

    'Desc: Used to specify flight info item type
    Public Enum ItemTypes
        ''' <summary>
        ''' CreateItemType has a branch for eight of these thirteen members. WXCharts,
        ''' UploadedDocuments, RunwayAnalysis, the member after RunwayAnalysis and UnknownItem all
        ''' reach its Case Else and throw.
        ''' </summary>
        Messages
        Log
        WX
        NOTAMs
        ATCShort
        ATCFull
        ATCFullFAA
        WXCharts
        UploadedDocuments
        RunwayAnalysis
        AcukwikAirportInfo
        GeneralTerminalOrPPSText
        UnknownItem
    End Enum

    'Desc: PPS name
    Protected g_sPPSName As String = ""

    ' Desc: Flightlog ID
    Protected g_sFlightLogID As String = ""

    'Desc: FlightIDInt of flight or (FlightIDInt of first flight in) flight group being reported on
    Protected g_sFlightIDInts As String = ""

    'Desc: Indicates flight info type of the object
    Protected g_enCBInfType As ItemTypes = ItemTypes.WX

    'Desc: Real or adhoc departure (SchTimeDep)
    Protected g_sSTD As String = ""

    'Desc: List of all included NOTAMs
    Protected g_dsAllIncludedNOTAMs As New DataSet()

    Protected dtable As New DataTable("dtAllExcludedNOTAMs")

#End Region

    ''' <summary>
    ''' Plain-text copy of what the briefing, messages and short ATC methods draw, built up as the
    ''' document is built: heading first, then one block per airport, message or flight.
    ''' </summary>
    Protected g_sbLogText As New StringBuilder

    'Desc: Set to true if FIR NOTAMs should be excluded from latest valid NOTAM and flight log NOTAM briefing(s)
    Protected g_boHideFIRNOTAMs As Boolean = False

    Protected g_boLinksToExcludedNOTAMs As Boolean = True

    ''' <summary>
    ''' Every constructor with parameters creates or assigns it before anything is drawn. The
    ''' parameterless constructor leaves it Nothing, so OutputByteArray and OutputDynPdfDoc fail on
    ''' such an instance until ConstructShortATC has run.
    ''' </summary>
    Protected g_oFlightInfoDoc As AS_PdfDoc

    ' Temporary string
    Protected g_sTempStr As String

    'Desc: Set to true if usemissions parameter is specified. When true, this parameter allows the doc label to be centered
    Protected g_boUseMissions As Boolean
    ''' <summary>
    ''' Set only by ConstructShortATC, and only when it is given a non-empty mission id; otherwise
    ''' g_boUseMissions is set False and this value is left as it was.
    ''' </summary>
    Protected g_sMissionIDInt As String

#Region " Flight Group item specific "

    ''' <summary>
    ''' When True, CreateShortATCPdfDoc uses the singular single-flight heading even for a flight
    ''' group and skips the list of group flights.
    ''' </summary>
    Protected g_boNoFlightGroupInfoCompacting As Boolean = False

    ''' <summary>
    ''' One row per flight, holding the flight log columns and ATC form fields that the
    ''' Create…PdfDoc methods read by name. GetDataNeeded fills it from flight logs, and the ad hoc
    ''' ATC constructors fill it with a single built row. The two full ATC form methods read only
    ''' row 0.
    ''' </summary>
    Protected g_dtFlightsData As DataTable

    'Desc: Retrieves all data needed to create the item type. This differs depending on 
    '      whether the item is for a single flight or for a flight group being reported on
    Protected g_boFlightGroup As Boolean

    Protected g_boDocumentPagesHalfSized As Boolean

    'Desc: Used to load unique list of all flight group flight ICAOs before extracting alternate ICAOs, in FG_LoadAnyEXOPSAptICAOsForAFlight
    Protected g_htFG_EXOPSICAOsRef As New Hashtable

#End Region

    ''' <summary>
    ''' When True, GetFlightsAirports builds each Flight from the values in its row instead of
    ''' loading it by the row's ID column.
    ''' </summary>
    Private _boAdHocFlight As Boolean = False
    ''' <summary>
    ''' Chooses the source of the PPS text in GetStrSrc: True reads the local file and False calls
    ''' the database procedure. Both constructors that assign it set it to True.
    ''' </summary>
    Private _boLocalDataSources As Boolean = False
    Private _sPPSDir As String = ""

    ''' <summary>
    ''' Set by GetGraphicsCodeLen when a signature code is recognised and a signature image was
    ''' supplied; HandleGraphicsCode draws that image and clears the flag at the end of the code.
    ''' </summary>
    Private g_AddSignatureImage As Boolean = False
    ''' <summary>
    ''' Set for a logo code only when a logo image was supplied. Without one the code still gets its
    ''' length, and HandleGraphicsCode falls through to AddImage, which draws a file from PPSDir.
    ''' </summary>
    Private g_AddCompanyLogoImage As Boolean = False
    ''' <summary>
    ''' Number of characters after the opening '*' that belong to the current graphics code.
    ''' HandleGraphicsCode finishes the code once its position counter passes this number.
    ''' </summary>
    Private g_iGraphicsCodeLen As Integer = 0
    ''' <summary>
    ''' Image file name captured from a file code, extension included. It is not reset between
    ''' codes, and AddImage uses Logo01.gif while it is still empty.
    ''' </summary>
    Private g_sGraphicsFileName As String = ""

#Region " WX and NOTAMs days item specifics "

    ''' <summary>
    ''' When True, graphics codes are still read and their characters still dropped from the text,
    ''' but HandleGraphicsCode adds no image for them.
    ''' </summary>
    Private _boIgnoreGraphicsCodes As Boolean = False

    'Desc: Used to pass along the source PPS Text Format
    Private g_sTerminalTypeOrPPSText As String = ""

#End Region

#Region " Parameters for support of the Image stamp of the company logo and/or signature image "

    ' Receives the Base64 String of the Signature Image
    Private g_sSignatureBase64 As String = ""
    ' Receives the Base64 String of the Company Logo Image
    Private g_sCompanyLogoBase64 As String = ""

#End Region

    ''' <summary>
    ''' Only the constructor with graphics sizes sets these, and only from values above zero. The
    ''' height is handed to AS_PdfDoc.AddImageFromFile for file images.
    ''' </summary>
    Private _sgGraphicsTargetHeightCm As Single = 0.0F
    Private _sgGraphicsTargetWidthCm As Single = 0.0F

    ''' <summary>
    ''' When False, ConstructShortATC drops the first three characters of a single flight's log id.
    ''' It also tells the short ATC method to leave the prefix out of the group flight labels.
    ''' </summary>
    Protected g_boUseICAOFlightLogPrefixOnMainPg As Boolean = True

    'Desc: Used as local storage for adding bookmarks. Reset as "" at start of each new WX and NOTAM briefing
    Protected g_sBookmark As String = ""

    ' Customer-specific workaround
    Protected g_boTelrerexCustomer As Boolean = False

    ''' <summary>
    ''' Keyed by flight log id and filled by GetDataNeeded for the customer branch. While it is
    ''' Nothing, CreateShortATCPdfDoc builds every flight's text from its row; otherwise a non-empty
    ''' entry for the flight is printed instead of the built text.
    ''' </summary>
    Protected g_slTelrerexFPLMsgs As SortedList = Nothing

    ''' <summary>
    ''' Digit string for a flight's place in a group. When it is non-empty, bookmark titles get it
    ''' as a Roman numeral, so "2" turns "Flight Log" into "Flight Log (II)".
    ''' </summary>
    Protected g_sFlightGroupBookmarkIndex As String = ""

    ''' <summary>
    ''' Points per centimetre: 72 points per inch divided by 2.54 cm per inch is about 28.35.
    ''' </summary>
    Protected Const c_dCm2Pt As Double = 28.35

#Region " ------------------------------------------------ PPS Text Format specific fields --------------------------------------------- "

    ''' <summary>
    ''' Whole source text. StrSrc2ArrLst pads blank lines in it and splits it into g_alSrcTxtLns.
    ''' </summary>
    Private g_sSrcString As String = ""
    ''' <summary>
    ''' Filled by ExtractDocProp from the document property block at the top of the source.
    ''' </summary>
    Private g_sDocCreator As String
    Private g_sDocAuthor As String
    Private g_sDocTitle As String
    ''' <summary>
    ''' Source lines left after the document property block, in order; CreateFlightLogPdfDoc walks
    ''' through them.
    ''' </summary>
    Private g_alSrcTxtLns As New ArrayList()
    ''' <summary>
    ''' Current source line. It is the For Each variable in CreateFlightLogPdfDoc so that
    ''' GetGraphicsCodeLen can look ahead in it.
    ''' </summary>
    Private g_sSrcLn As String
    ''' <summary>
    ''' One-based position of g_sRlvtChr within g_sSrcLn. It is used as the loop counter so that
    ''' GetGraphicsCodeLen can read the characters after it.
    ''' </summary>
    Private g_iSrcChrCtr As Integer
    Private g_sRlvtChr As String
    ''' <summary>
    ''' Count of printable characters handled on the current line, reset to 0 at the end of each
    ''' line.
    ''' </summary>
    Private g_iChrOnLn As Integer
    ''' <summary>
    ''' True after an escape character (code 27). The next character is then read by
    ''' HandleCharFormatCode instead of being printed.
    ''' </summary>
    Private g_boReadingCharFormatCode As Boolean
    ''' <summary>
    ''' True while the characters of a recognised graphics code are being consumed by
    ''' HandleGraphicsCode.
    ''' </summary>
    Private g_boReadingGraphicsCode As Boolean
    Private g_iGraphicsCodeCharPosi As Integer
    ''' <summary>
    ''' The Accumulating pair describes the run being collected. The ToAdd pair is the snapshot
    ''' taken when a run is flushed, and AddATextArea reads only the ToAdd pair. Bold and shade
    ''' carry across source lines until a code of value 255 clears them.
    ''' </summary>
    Private g_bAccumulatingAreaBold As Boolean
    Private g_bAreaToAddBold As Boolean
    Private g_bAccumulatingAreaShaded As Boolean
    Private g_bAreaToAddShaded As Boolean
    ''' <summary>
    ''' Character type of the run being collected; a character of another type flushes the run.
    ''' </summary>
    Private g_sAccumulatingAreaCharType As String
    Private g_sAccumulatingAreaChrs As String
    ''' <summary>
    ''' Copy of the run handed to AddATextArea at a flush; it is emptied right after.
    ''' </summary>
    Private g_sStoredAreaChrs As String
    ''' <summary>
    ''' Set when the document property block ends, or as soon as the first line is not its start
    ''' marker. After that, every line goes straight to g_alSrcTxtLns.
    ''' </summary>
    Private g_boSkipChkForServerPDFMakerDocProps As Boolean
    Private g_boReadingDocProps As Boolean
    Private g_sCharType As String = ""

#End Region

#Region " PROPERTIES "

    Public Property AdHocFlight() As Boolean
        Get
            Return _boAdHocFlight
        End Get
        Set(ByVal value As Boolean)
            _boAdHocFlight = value
        End Set
    End Property

    Private Property LocalDataSources() As Boolean
        Get
            Return _boLocalDataSources
        End Get
        Set(ByVal value As Boolean)
            _boLocalDataSources = value
        End Set
    End Property

    Private Property PPSDir() As String
        Get
            Return _sPPSDir
        End Get
        Set(ByVal value As String)
            _sPPSDir = value
        End Set
    End Property

    Private Property IgnoreGraphicsCodes() As Boolean
        Get
            Return _boIgnoreGraphicsCodes
        End Get
        Set(ByVal value As Boolean)
            _boIgnoreGraphicsCodes = value
        End Set
    End Property

    ''' <summary>
    ''' Used as the final argument of AS_PdfDoc.AddImageFromFile; it stays 0 unless the constructor
    ''' sets it.
    ''' </summary>
    Public Property GraphicsTargetHeightCm() As Single
        Get
            Return _sgGraphicsTargetHeightCm
        End Get
        Set(ByVal value As Single)
            _sgGraphicsTargetHeightCm = value
        End Set
    End Property

    Public Property GraphicsTargetWidthCm() As Single
        Get
            Return _sgGraphicsTargetWidthCm
        End Get
        Set(ByVal value As Single)
            _sgGraphicsTargetWidthCm = value
        End Set
    End Property

#End Region

#Region " CLASS CONSTRUCTOR "

    ''' <summary>
    ''' Builds nothing: g_oFlightInfoDoc stays Nothing until ConstructShortATC is called.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Renders the given text at once. When the text is empty, CreateFlightLogPdfDoc reads the
    ''' source through GetStrSrc, which with LocalDataSources True is the local PPSText.txt file.
    ''' The two Base64 images are kept for the logo and signature codes in the text.
    ''' </summary>
    Public Sub New _
        (ByVal sTerminalTypeOrPPSText As String, _
         ByVal sSignatureBase64 As String, _
         ByVal sCompanyLogoBase64 As String, _
         ByVal sPPSDir As String, _
         Optional ByVal sgGraphicsTargetHeightCm As Single = 0.0, _
         Optional ByVal sgGraphicsTargetWidthCm As Single = 0.0, _
         Optional ByVal boAllowPrint As Boolean = True, _
         Optional ByVal boAllowEdit As Boolean = True, _
         Optional ByVal boAllowCopy As Boolean = True, _
         Optional ByVal boAddWatermark As Boolean = False)

        Me.g_sTerminalTypeOrPPSText = sTerminalTypeOrPPSText

        ' Used to get Logo and signature images to use in Graphics String stamp in PPS Text format 
        Me.g_sSignatureBase64 = sSignatureBase64
        Me.g_sCompanyLogoBase64 = sCompanyLogoBase64

        Me.g_oFlightInfoDoc = New AS_PdfDoc

        LocalDataSources = True
        Me.PPSDir = sPPSDir

        ' Flags are only ever switched off, so AS_PdfDoc's own defaults stand when the caller
        ' passes True. The watermark is added before any content.
        With g_oFlightInfoDoc
            If Not boAllowPrint Then .AllowPrint = False
            If Not boAllowEdit Then .AllowEdit = False
            If Not boAllowCopy Then .AllowCopy = False
            If boAddWatermark Then .AddWatermark()
        End With

        '  For flight information item specific data storage group:
        g_sFlightLogID = "[PPSToPdf general terminal type text]"
        g_enCBInfType = ItemTypes.GeneralTerminalOrPPSText

        ' Only values above zero replace the default of 0.
        If sgGraphicsTargetHeightCm > 0.0F Then GraphicsTargetHeightCm = sgGraphicsTargetHeightCm
        If sgGraphicsTargetWidthCm > 0.0F Then GraphicsTargetWidthCm = sgGraphicsTargetWidthCm

        ' Runs last because the dispatch and the parser read the type, text, images and page
        ' settings set above.
        CreateItemType()
    End Sub

    ''' <summary>
    ''' Renders the flight log text read by GetStrSrc; since LocalDataSources is set True here, that
    ''' text comes from the local PPSText.txt file.
    ''' </summary>
    Public Sub New( _
                ByVal boLocalDataSources As Boolean, _
                ByVal sPPSDir As String, _
                Optional ByVal boAllowPrint As Boolean = True, _
                Optional ByVal boAllowEdit As Boolean = True, _
                Optional ByVal boAllowCopy As Boolean = True, _
                Optional ByVal boAddWatermark As Boolean = False)

        Me.g_oFlightInfoDoc = New AS_PdfDoc

        LocalDataSources = True
        Me.PPSDir = sPPSDir

        With g_oFlightInfoDoc
            If Not boAllowPrint Then .AllowPrint = False
            If Not boAllowEdit Then .AllowEdit = False
            If Not boAllowCopy Then .AllowCopy = False
            If boAddWatermark Then .AddWatermark()
        End With

        '  For flight information item specific data storage group:
        g_sFlightLogID = "[PPSToPdf flight log]"
        g_enCBInfType = ItemTypes.Log

        CreateItemType()
    End Sub

    ''' <summary>
    ''' Builds the full ICAO ATC form from caller values. The hashtable must hold sPPSName, sSTD and
    ''' every key that AdHocFlt_CreateDataTableRecord_ATC reads. A missing key yields Nothing, and
    ''' its ToString then throws a NullReferenceException.
    ''' </summary>
    Public Sub New( _
                   ByVal boLocalDataSources As Boolean, _
                   ByVal sPPSDir As String, _
                   ByVal htAllParams As Hashtable)

        Me.g_oFlightInfoDoc = New AS_PdfDoc

        g_enCBInfType = ItemTypes.ATCFull

        g_sPPSName = htAllParams("sPPSName").ToString
        g_sSTD = htAllParams("sSTD").ToString
        g_boUseMissions = False

        ' Must run before CreateItemType, because CreateFullATCFormPdfDoc reads row 0 of the table
        ' built here.
        AdHocFlt_CreateDataTableRecord_ATC(htAllParams)
        CreateItemType(True)
    End Sub

    ''' <summary>
    ''' Takes the same inputs as the constructor above, but the extra Boolean selects this overload,
    ''' which sets ItemTypes.ATCFullFAA so the FAA form is drawn.
    ''' </summary>
    Public Sub New( _
                 ByVal boLocalDataSources As Boolean, _
                 ByVal sPPSDir As String, _
                 ByVal htAllParams As Hashtable, _
                 ByVal boFAAFormat As Boolean)

        Me.g_oFlightInfoDoc = New AS_PdfDoc

        g_enCBInfType = ItemTypes.ATCFullFAA

        g_sPPSName = htAllParams("sPPSName").ToString
        g_sSTD = htAllParams("sSTD").ToString
        g_boUseMissions = False

        AdHocFlt_CreateDataTableRecord_ATC(htAllParams)
        CreateItemType(True)
    End Sub

    ''' <summary>
    ''' Builds an error-note document for an item whose type could not be determined. The Integer
    ''' parameter only sets this signature apart, and g_enCBInfType is left as it is.
    ''' </summary>
    Public Sub New( _
                 ByVal sPPSName As String, _
                 ByVal sFltName As String, _
                 ByVal sSTD As String, _
                 ByVal sFltIDInt As String, _
                 ByVal sMissionID As String, _
                 ByVal sCBUser As String, _
                 ByVal iDummyParam As Integer)

        g_oFlightInfoDoc = _
            CreateErrorNotePdf("Unknown item", _
                            sFltIDInt, sFltName, sSTD, sPPSName, _
                            sCBUser, "Failed to determine information item type")
    End Sub

#End Region

#Region " PUBLIC PROPERTIES / METHODS "

    ''' <summary>
    ''' Returns the finished document's bytes, with half-sized pages when
    ''' AS_PdfDoc.dpfDocAsByteArray is asked for them.
    ''' </summary>
    Public Function OutputByteArray(Optional ByVal boDocPagesHalfSized As Boolean = False) As Byte()
        Return g_oFlightInfoDoc.dpfDocAsByteArray(boDocPagesHalfSized)
    End Function

    ' Expose the g_oFlightInfoDoc which contains the DynamicPDF document 
    Public Property OutputDynPdfDoc(Optional ByVal boDocPagesHalfSized As Boolean = False) As ceTe.DynamicPDF.Document
        Get
            ' Passes the current bookmark so the returned DynamicPDF document carries it. The
            ' setter passes False and an empty bookmark when it replaces the wrapped document.
            Return Me.g_oFlightInfoDoc.DynPdfDoc(boDocPagesHalfSized, Me.g_sBookmark)
        End Get
        Set(ByVal value As ceTe.DynamicPDF.Document)
            Me.g_oFlightInfoDoc.DynPdfDoc(False, "") = value
        End Set
    End Property

#End Region

#Region " ------------------------------------------------ Retrieval sub functions specific --------------------------------------------- "

    ''' <summary>
    ''' Only Messages, WX, NOTAMs and the three ATC types load flight logs here. g_sFlightIDInts is
    ''' handed whole to Flight.GetAnyNumberOfFlightLogs, which fills g_dtFlightsData. Other types
    ''' leave the table as it was, so their data must come from elsewhere.
    ''' </summary>
    Protected Sub GetDataNeeded()
        Select Case g_enCBInfType
            Case ItemTypes.Messages, _
                    ItemTypes.WX, ItemTypes.NOTAMs, _
                    ItemTypes.ATCShort, ItemTypes.ATCFull, _
                    ItemTypes.ATCFullFAA
                g_dtFlightsData = Flight.GetAnyNumberOfFlightLogs(g_sFlightIDInts)
        End Select

        ' Customer branch for short ATC: for each flight it fetches the filed flight plan messages
        ' and stores them by flight log id, so that CreateShortATCPdfDoc can print those instead
        ' of building the text.
        If g_enCBInfType = ItemTypes.ATCShort AndAlso g_boTelrerexCustomer Then
            Dim sLogID As String = ""
            Dim sTelrerexFLightLogID As String = ""
            Dim sATCID As String = ""

            g_slTelrerexFPLMsgs = New SortedList
            For Each oDR As DataRow In g_dtFlightsData.Rows
                If Not IsDBNull(oDR("FlightLogID")) Then sLogID = CType(oDR("FlightLogID"), String)
                If Not IsDBNull(oDR("ATCID")) Then sATCID = CType(oDR("ATCID"), String)
                sTelrerexFLightLogID = TextFxs.GetAmexsyFlightLogIDFromCBFlightNameAndATCID(sATCID, sLogID)

                ' SortedList.Add throws an ArgumentException for a key already present, so two
                ' rows with the same FlightLogID end the build here.
                g_slTelrerexFPLMsgs.Add( _
                    sLogID, _
                    Flight.GetAnyAmexsyFplMsgs_SingleFlt( _
                        sTelrerexFLightLogID, _
                        CStr(oDR("SchTimeDep")), _
                        g_sPPSName, _
                        CStr(oDR("DepApt")), _
                        CStr(oDR("DestApt"))))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Dispatches on g_enCBInfType to the one method that draws the item into g_oFlightInfoDoc.
    ''' boNoCompanyICAOPrefix reaches only the messages, WX, NOTAM and short ATC methods. A type
    ''' with no branch throws before anything is drawn.
    ''' </summary>
    Protected Sub CreateItemType( _
                    Optional ByVal boAdHocFlight As Boolean = False, _
                    Optional ByVal boNoCompanyICAOPrefix As Boolean = False)

        Select Case g_enCBInfType
            Case ItemTypes.Messages
                CreateMsgsPdfDoc(boNoCompanyICAOPrefix)

            Case ItemTypes.Log
                CreateFlightLogPdfDoc()

            Case ItemTypes.WX
                CreateWXBriefingPdfDoc(boNoCompanyICAOPrefix)

            Case ItemTypes.NOTAMs
                CreateNOTAMBriefingPdfDoc(boNoCompanyICAOPrefix)

            Case ItemTypes.ATCShort
                CreateShortATCPdfDoc(boNoCompanyICAOPrefix)

            Case ItemTypes.ATCFull
                CreateFullATCFormPdfDoc()

            Case ItemTypes.ATCFullFAA
                CreateFullATCFormFAAPdfDoc()

            Case ItemTypes.GeneralTerminalOrPPSText
                CreateFlightLogPdfDoc(g_sTerminalTypeOrPPSText)

            Case Else
                Throw New Exception("Unknown CB flight information type")
        End Select
    End Sub

#End Region

#Region " ------------------------------------------------ Added for flight group support --------------------------------------------- "

    Private Sub AddICAOToHashtable( _
                    ByRef hasTheHashtable As Hashtable, _
                    ByVal sICAOToAdd As String)
        ' Works as a set: the ICAO is the key, the value is always Nothing, and a repeat is
        ' skipped instead of raising Hashtable's duplicate-key error.
        If Not hasTheHashtable.Contains(sICAOToAdd) Then hasTheHashtable.Add(sICAOToAdd, Nothing)
    End Sub

    ''' <summary>
    ''' The string is read as back-to-back four-character codes: "ABCDWXYZ" adds ABCD and WXYZ,
    ''' while "ABCDWX" adds ABCD and stops at the two-character tail. Because g_htFG_EXOPSICAOsRef
    ''' is kept across calls, a code already seen for an earlier flight of the group is not added
    ''' again.
    ''' </summary>
    Private Sub FG_LoadAnyEXOPSAptICAOsForAFlight(ByVal sEXOPSAltAptICAOs As String)
        'Desc: Called at start of each flight, to identify unique alternates in flight group to avoid duplicate reporting. Loops through EXOPS airports fields, 
        '      calls AddICAOToHashtable for each 4-chr ICAO

        If Not ((Left(sEXOPSAltAptICAOs, 4) = "####") Or (sEXOPSAltAptICAOs = "")) Then
            Dim sICAO As String
            Dim iLen As Integer = Len(sEXOPSAltAptICAOs)

            For iUCTr As Integer = 1 To iLen Step 4
                sICAO = Mid(sEXOPSAltAptICAOs, iUCTr, 4)
                If Len(sICAO) <> 4 Then Exit For
                AddICAOToHashtable(g_htFG_EXOPSICAOsRef, sICAO)
            Next
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Resolves a template name against a folder, the application base directory when none is
    ''' given, and refuses any result outside that folder. The trailing separator makes the prefix
    ''' check match whole folder names, so a sibling folder whose name merely starts the same way
    ''' fails. A name such as "..\x.pdf", or an absolute path elsewhere, resolves outside and
    ''' throws. The comparison ignores case.
    ''' </summary>
    Protected Overridable Function ProjectFileGetFullPath(ByVal sFileName As String, Optional ByVal sTemplateFolder As String = "") As String
        If String.IsNullOrEmpty(sTemplateFolder) Then sTemplateFolder = AppDomain.CurrentDomain.BaseDirectory

        Dim sBaseDir As String = IO.Path.GetFullPath(sTemplateFolder)
        If Not sBaseDir.EndsWith(IO.Path.DirectorySeparatorChar.ToString()) Then sBaseDir &= IO.Path.DirectorySeparatorChar

        Dim sFullPath As String = IO.Path.GetFullPath(IO.Path.Combine(sBaseDir, sFileName))
        If Not sFullPath.StartsWith(sBaseDir, StringComparison.OrdinalIgnoreCase) Then
            Throw New Exception("Template file name '" & sFileName & "' does not refer to a file inside the template folder.")
        End If

        Return sFullPath
    End Function

    ''' <summary>
    ''' Draws an error note into the current document: a centred bold heading naming the item and
    ''' flight, then a left-aligned block with origin, description and time. AS_PdfDoc handles page
    ''' breaks for both.
    ''' </summary>
    Private Sub CreateErrorNote(ByVal sItemTypeText As String)
        With g_oFlightInfoDoc

            .AddSecondaryErrorPageHeading("")

            Dim sbLogText As New System.Text.StringBuilder("")
            ' sbrText is a second reference to the same builder, so clearing sbLogText below also
            ' empties what sbrText appends to.
            Dim sbrText As System.Text.StringBuilder = sbLogText

            With sbrText
                .Append(vbCrLf)
                .Append(sItemTypeText)
                .Append(vbCrLf)
                .Append(vbCrLf)
                .Append("for")
                .Append(vbCrLf)
                .Append(vbCrLf)
                .Append("Flight ")
                .Append(g_sFlightLogID)
                .Append(" (STD ")
                ' Right keeps the last six characters of the STD, or the whole string when it is
                ' shorter.
                .Append(Right(g_sSTD, 6))
                .Append(")")
            End With

            Dim oTextFont As ceTe.DynamicPDF.Font = ceTe.DynamicPDF.Font.HelveticaBold
            Dim oTextColor As CmykColor = CmykColor.Black

            .AddNoteTextArea_PgBreakHandled(sbLogText.ToString, ceTe.DynamicPDF.TextAlign.Center, oTextFont, oTextColor, 14)

            sbLogText.Length = 0

            With sbrText
                .Append(vbCrLf)
                .Append(vbCrLf)
                .Append(vbCrLf)
                .Append(vbCrLf)
                .Append("Error Origin         :  FltInfoPdf_WS")
                .Append(vbCrLf)
                .Append("Error Description:  Failed to locate flight ID ")
                .Append(g_sFlightIDInts)
                .Append(vbCrLf)
                .Append("Time of Error       :  ")
                .Append(Format(Now(), "yyyyMMdd HH:mm:ss"))
                .Append(" UTC")
            End With

            .AddNoteTextArea_PgBreakHandled(sbLogText.ToString, ceTe.DynamicPDF.TextAlign.Left, oTextFont, oTextColor, 10)
        End With
    End Sub

    ''' <summary>
    ''' Returns a new document and leaves g_oFlightInfoDoc untouched; the caller decides where the
    ''' document goes, as the unknown-item constructor does by assigning it. An empty sErrTxt is
    ''' reported as an unknown error followed by the flight id.
    ''' </summary>
    Public Function CreateErrorNotePdf( _
                         ByVal sItemTypeText As String, _
                         ByVal sFltIDInt As String, _
                         ByVal sFltName As String, _
                         ByVal sSTD As String, _
                         ByVal sPPSName As String, _
                         ByVal sCBUser As String, _
                         ByVal sErrTxt As String) As AS_PdfDoc
        Dim oFlightInfoDoc As New AS_PdfDoc

        oFlightInfoDoc.AddSecondaryErrorPageHeading("")

        Dim sbLogText As New System.Text.StringBuilder("")

        With oFlightInfoDoc

            With sbLogText
                .Append(vbCrLf)
                .Append(sItemTypeText)
                .Append(vbCrLf)
                .Append(vbCrLf)
                .Append("for")
                .Append(vbCrLf)
                .Append(vbCrLf)
                .Append("Flight ")
                .Append(sFltName)
                .Append(" (STD ")
                .Append(Right(sSTD, 6))
                .Append(")")
            End With

            Dim oTextFont As ceTe.DynamicPDF.Font = ceTe.DynamicPDF.Font.HelveticaBold
            Dim oTextColor As CmykColor = CmykColor.Black

            .AddNoteTextArea_PgBreakHandled(sbLogText.ToString, ceTe.DynamicPDF.TextAlign.Center, oTextFont, oTextColor, 14)

            With sbLogText
                .Length = 0
                .Append(vbCrLf)
                .Append(vbCrLf)
                .Append(vbCrLf)
                .Append(vbCrLf)
                .Append("Error Origin      :  CB PdfMaker http handler, AS_FltInfoPdf")
                .Append(vbCrLf)
                If sErrTxt = "" Then
                    .Append("Error Description :  [Unknown error] ")
                    .Append(sFltIDInt)
                Else
                    .Append("Error Description :  " + sErrTxt)
                End If
                .Append(vbCrLf)
                .Append("Time of Error     :  ")
                .Append(Format(Now(), "yyyyMMdd HH:mm:ss"))
                .Append(" UTC")
                .Append(vbCrLf)
                .Append("PPS Name          :  ")
                .Append(sPPSName)
                .Append(vbCrLf)
                .Append("CB User Name      :  ")
                .Append(sCBUser)
                .Append(vbCrLf)
                .Append("FlightIDInt       :  ")
                .Append(sFltIDInt)
            End With

            ' The details switch to monospaced Courier so that the padded labels line up in a
            ' column.
            oTextFont = ceTe.DynamicPDF.Font.Courier

            .AddNoteTextArea_PgBreakHandled(sbLogText.ToString, ceTe.DynamicPDF.TextAlign.Left, oTextFont, oTextColor, 10)
        End With

        Return oFlightInfoDoc
    End Function

    ''' <summary>
    ''' Parses a decimal number with either separator by rewriting it to the current culture's
    ''' separator before IsNumeric and CDbl. Under a comma culture, "10.5" becomes "10,5" and yields
    ''' 10.5. Because every comma and dot is rewritten, a group separator makes the parse throw:
    ''' "1,234.5" under a dot culture becomes "1.234.5". Cultures with any other separator throw at
    ''' once.
    ''' </summary>
    Public Function GetDoubleFromString(ByVal Str As String) As Double
        Dim sSeparator As String = Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator
        Select Case sSeparator
            Case ","
                If IsNumeric(Str.Replace(".", ",")) Then
                    GetDoubleFromString = CDbl(Str.Replace(".", ","))
                Else
                    Throw New Exception("Invalid numeric string in current culture. Can't convert from String to Double")
                End If

            Case "."
                If IsNumeric(Str.Replace(",", ".")) Then
                    GetDoubleFromString = CDbl(Str.Replace(",", "."))
                Else
                    Throw New Exception("Invalid numeric string in current culture. Can't convert from String to Double")
                End If

            Case Else
                Throw New Exception("Unknown culture. Can't convert from String to Double")
        End Select
    End Function

#Region " Messages PDF doc specific "

    ''' <summary>
    ''' The messages of the item's flights: the filed flight-plan messages that AMEXSY holds for
    ''' each, found by its AMEXSY flight log id (from ATC id and flight name), STD and airports.
    ''' </summary>
    Protected Overridable Sub CreateMsgsPdfDoc(ByVal boUseICAOFlightLogPrefixOnMainPg As Boolean)
        ' Prints one fixed-width block per flight row. CStr throws on a DBNull in ATCID,
        ' FlightLogID, SchTimeDep, DepApt or DestApt, so those columns must be filled.
        AddBriefingHeading("Messages")
        For Each oDataRow As DataRow In g_dtFlightsData.Rows
            Dim sMsgs As String = Flight.GetAnyAmexsyFplMsgs_SingleFlt(
                TextFxs.GetAmexsyFlightLogIDFromCBFlightNameAndATCID(CStr(oDataRow("ATCID")), CStr(oDataRow("FlightLogID"))),
                CStr(oDataRow("SchTimeDep")), g_sPPSName, CStr(oDataRow("DepApt")), CStr(oDataRow("DestApt")))
            If sMsgs = "" Then sMsgs = "No messages found"
            g_oFlightInfoDoc.AddFixedWidthFontTextArea_PgBreakHandled(sMsgs, False, 10, False)
            g_sbLogText.Append(sMsgs & vbCrLf & vbCrLf)
        Next
    End Sub

#End Region

#Region " Flight Log specific "

    ''' <summary>
    ''' Parses the PPS text and draws it line by line. Page property blocks change the layout,
    ''' "**NEW**" starts a page, and every other line is scanned character by character. The runs
    ''' built during the scan are flushed into the document at each change of character type and at
    ''' the end of the line.
    ''' </summary>
    Private Sub CreateFlightLogPdfDoc(Optional ByVal sGeneralTerminalTypeText As String = "")
        With g_oFlightInfoDoc
            ' Flight log specific page settings
            If sGeneralTerminalTypeText.Length > 0 Then .PageOrientation = AS_PdfDoc.PageOrientations.Landscape
            If sGeneralTerminalTypeText.Length > 0 Then .FontSzInPt = 10.0
            If sGeneralTerminalTypeText.Length > 0 Then .PageBottomMargin = 0.3F
            If sGeneralTerminalTypeText.Length > 0 Then .PageRightMargin = 0.0F

            ' Empty text means a flight log, so the source is fetched through GetStrSrc.
            If sGeneralTerminalTypeText.Length <= 0 Then
                g_sSrcString = GetStrSrc()
            Else
                g_sSrcString = sGeneralTerminalTypeText
            End If

            ' Also removes the document property block, so g_alSrcTxtLns holds only lines to
            ' render and page property lines.
            StrSrc2ArrLst()

            Dim boReadingPgProp As Boolean = False
            For Each g_sSrcLn In g_alSrcTxtLns
                ' The markers are compared on their first 34 characters. The lines between them go
                ' to ExtractPgProp, and neither the markers nor those lines are drawn. A start
                ' marker with no end marker turns every later line into a property line.
                If Left(g_sSrcLn, 34) = "Start ServerPdfMaker Page Properti" Or boReadingPgProp Then
                    Select Case Left(g_sSrcLn, 34)
                        Case "Start ServerPdfMaker Page Properti"
                            boReadingPgProp = True
                        Case "End ServerPdfMaker Page Properties"
                            boReadingPgProp = False
                        Case Else
                            ExtractPgProp(g_sSrcLn)
                    End Select
                Else
                    Select Case Left(g_sSrcLn, 7)
                        ' The rest of such a line is not rendered.
                        Case "**NEW**"
                            .NewPage()
                        Case Else
                            With Me
                                Dim iSrcLnLen As Integer = Len(g_sSrcLn)

                                ' The counter is the field g_iSrcChrCtr, so GetGraphicsCodeLen,
                                ' called from inside the loop, can see where the scan stands.
                                For .g_iSrcChrCtr = 1 To iSrcLnLen
                                    g_sRlvtChr = Mid(g_sSrcLn, g_iSrcChrCtr, 1)

                                    ' The order of tests matters. A pending format code takes the
                                    ' character first, so an escape right after an escape leaves
                                    ' the code pending for the following character. Next, an
                                    ' escape starts a code, the characters of a running graphics
                                    ' code are consumed, and a '*' is checked for a code after it.
                                    ' Anything else is printed.
                                    If g_boReadingCharFormatCode Then
                                        HandleCharFormatCode()
                                    ElseIf AscW(g_sRlvtChr) = 27 Then
                                        g_boReadingCharFormatCode = True
                                    ElseIf g_boReadingGraphicsCode Then
                                        HandleGraphicsCode()
                                    ElseIf g_sRlvtChr = "*" Then
                                        ' Peek ahead to see if a graphics code is present, and if it is, set the file name
                                        g_iGraphicsCodeLen = GetGraphicsCodeLen()
                                        ' When no code is found, the '*' itself is printed like
                                        ' any other character.
                                        If g_iGraphicsCodeLen > 0 Then
                                            g_boReadingGraphicsCode = True
                                            g_iGraphicsCodeCharPosi = 1
                                        Else
                                            HandlePrintableChar()
                                        End If
                                    Else
                                        HandlePrintableChar()
                                    End If
                                Next

                                ' Because EOL for a source line always terminates any graphical or text area
                                If g_sAccumulatingAreaChrs <> "" Then
                                    ' The run is flushed with its own bold and shade as the last
                                    ' area on the line, so AddATextArea adds the line-break
                                    ' marker. The bold and shade flags themselves are not reset
                                    ' and carry into the next line.
                                    g_sStoredAreaChrs = g_sAccumulatingAreaChrs

                                    g_bAreaToAddBold = g_bAccumulatingAreaBold
                                    g_bAreaToAddShaded = g_bAccumulatingAreaShaded

                                    AddATextArea(g_sStoredAreaChrs, g_sAccumulatingAreaCharType, True)

                                    g_sAccumulatingAreaChrs = ""
                                    g_sStoredAreaChrs = ""
                                End If

                                g_iChrOnLn = 0
                            End With
                    End Select
                End If
            Next

            If g_sBookmark.Length > 0 Then
                Dim sBookmark As String = "Flight Log"
                If g_sFlightGroupBookmarkIndex <> "" Then sBookmark &= " (" & ArabicToRomanFlightRelevanceRef(g_sFlightGroupBookmarkIndex) & ")"
                .AddBookmark(sBookmark, False)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Replaces each digit 1 to 7 separately, in order. The Roman letters added contain no digits,
    ''' so later passes never touch earlier output. "3" becomes "III", and 0, 8, 9 and other
    ''' characters pass through unchanged.
    ''' </summary>
    Private Function ArabicToRomanFlightRelevanceRef( _
                       ByVal sFlightRelevanceRef As String) As String
        ' FlightGroupIndex is in Arabic numbers. This function returns the Roman value for display with a bookmark.
        sFlightRelevanceRef = Replace(sFlightRelevanceRef, "1", "I")
        sFlightRelevanceRef = Replace(sFlightRelevanceRef, "2", "II")
        sFlightRelevanceRef = Replace(sFlightRelevanceRef, "3", "III")
        sFlightRelevanceRef = Replace(sFlightRelevanceRef, "4", "IV")
        sFlightRelevanceRef = Replace(sFlightRelevanceRef, "5", "V")
        sFlightRelevanceRef = Replace(sFlightRelevanceRef, "6", "VI")
        sFlightRelevanceRef = Replace(sFlightRelevanceRef, "7", "VII")

        ArabicToRomanFlightRelevanceRef = sFlightRelevanceRef
    End Function

#End Region

#Region " ------------------------------------------------ PPS Text Format specific --------------------------------------------- "

    ''' <summary>
    ''' Called when g_sRlvtChr is a '*', and looks at the rest of the line. "*01" gives a logo code
    ''' of length three, "*SIGN" a signature code of length five, and "*name.ext" with a gif, jpg,
    ''' png or bmp extension a file code as long as "*name.ext". The length leaves out the opening
    ''' '*', so "**01" consumes four characters in all. A result of 0 means no code, and the '*' is
    ''' printed.
    ''' </summary>
    Public Function GetGraphicsCodeLen() As Integer
        Dim iCodeLen As Integer = 0
        Dim sRestOfLn As String = Mid(g_sSrcLn, g_iSrcChrCtr + 1)

        If Len(sRestOfLn) > 2 And Mid(g_sSrcLn, g_iSrcChrCtr + 1, 3) = "*01" Then
            ' The length is returned even without a logo image. HandleGraphicsCode then falls
            ' through to AddImage and draws g_sGraphicsFileName, or Logo01.gif, from PPSDir.
            If Not String.IsNullOrEmpty(g_sCompanyLogoBase64) Then g_AddCompanyLogoImage = True
            iCodeLen = 3
        ElseIf Not String.IsNullOrEmpty(g_sSignatureBase64) And Len(sRestOfLn) > 2 And Mid(g_sSrcLn, g_iSrcChrCtr + 1, 5) = "*SIGN" Then
            g_AddSignatureImage = True
            iCodeLen = 5
        ElseIf Len(sRestOfLn) > 7 Then
            Dim sPattern As String = "^([*]{1})([^\\/*?""<>|]{1,20})(\.)(gif|jpg|png|bmp{1})(.?)+"
            If Regex.IsMatch(sRestOfLn, sPattern, RegexOptions.IgnoreCase) Then
                With Regex.Match(sRestOfLn, sPattern, RegexOptions.IgnoreCase)
                    g_sGraphicsFileName = .Groups(2).ToString & "."
                    g_sGraphicsFileName &= .Groups(4).ToString
                End With
                iCodeLen = Len(g_sGraphicsFileName) + 1
            End If
        End If

        Return iCodeLen
    End Function

    Public Function GetStrSrc() As String
        Dim sStrSrc As String = ""
        If Not LocalDataSources Then
            sStrSrc = GetStrSrcFromDB()
        Else
            sStrSrc = GetStrSrcFromLocalFile()
        End If
        Return sStrSrc
    End Function

    ''' <summary>
    ''' Returns the first column of the first row of as_WebCB_GetPdfLogTxt for the flight id, so
    ''' g_sFlightIDInts must convert to a single Integer. With no row, the returned text is the
    ''' error message, which is then rendered like source text. A NULL in that column makes
    ''' GetString throw.
    ''' </summary>
    Public Function GetStrSrcFromDB() As String
        Dim sStrSrc As String = "Error in AS_FltInfoPdf: Nothing read from database source field 'LogTextPDF'"

        Using theSqlConn As New SqlConnection(Legacy.DataBase.SqlConnStr(Legacy.DataBases.ASDataTrans))
            Using theSqlCmd As New SqlCommand()
                With theSqlCmd
                    Dim sSQL As String = "as_WebCB_GetPdfLogTxt"
                    .CommandText = sSQL
                    .Connection = theSqlConn
                    .CommandType = Data.CommandType.StoredProcedure
                    .Parameters.AddWithValue("@FlightIDInt", CInt(g_sFlightIDInts))
                End With

                theSqlConn.Open()
                Using theReader As SqlDataReader = theSqlCmd.ExecuteReader()
                    If theReader.Read() Then sStrSrc = theReader.GetString(0)
                End Using
            End Using
        End Using

        Return sStrSrc
    End Function

    ''' <summary>
    ''' Reads PPSText.txt from the temporary folder given by MFileLocationsManager, and throws with
    ''' the path when the file is missing. Encoding.Default decides how the file's bytes map to
    ''' characters, and so which codes GetChrType later sees.
    ''' </summary>
    Public Function GetStrSrcFromLocalFile() As String
        Dim sFilePath As String = IO.Path.Combine(Legacy.MFileLocationsManager.Instance().PPS2PDFTempDir(), "PPSText.txt")
        Dim sStrSrc As String = String.Format("Error: Nothing read from PPS text source file '{0}'", sFilePath)

        If (New IO.FileInfo(sFilePath)).Exists Then
            Try
                sStrSrc = IO.File.ReadAllText(sFilePath, Encoding.Default)
            Catch ex As Exception
                Throw ex
            End Try
        Else
            Throw New Exception("PPS text source file not found:" & vbCrLf & vbCrLf & "'" & sFilePath & "'")
        End If

        Return sStrSrc
    End Function

    ''' <summary>
    ''' Blank lines are padded with a space because a line with no characters creates no run, so it
    ''' gets no line-break marker and vanishes from the output. The space is flushed as the last
    ''' area of its line. Triples are replaced before pairs because Replace does not overlap
    ''' matches: under the pair rule alone, three CRs would become CR, space, CR, CR, leaving two
    ''' breaks adjacent. Only CR LF splits lines; a lone CR or LF stays inside a line.
    ''' </summary>
    Public Sub StrSrc2ArrLst()
        g_sSrcString = Replace(g_sSrcString, vbCr & vbCr & vbCr, vbCr & " " & vbCr & " " & vbCr)
        g_sSrcString = Replace(g_sSrcString, vbCr & vbCr, vbCr & " " & vbCr)
        g_sSrcString = Replace(g_sSrcString, vbLf & vbLf & vbLf, vbLf & " " & vbLf & " " & vbLf)
        g_sSrcString = Replace(g_sSrcString, vbLf & vbLf, vbLf & " " & vbLf)
        g_sSrcString = Replace(g_sSrcString, vbCrLf & vbCrLf & vbCrLf, vbCrLf & " " & vbCrLf & " " & vbCrLf)
        g_sSrcString = Replace(g_sSrcString, vbCrLf & vbCrLf, vbCrLf & " " & vbCrLf)

        Dim sReadLn As String
        For Each sReadLn In Split(g_sSrcString, vbCrLf)
            HandleSrcLn(sReadLn)
        Next
    End Sub

    ''' <summary>
    ''' Only the very start of the source can hold the document property block. The first line that
    ''' is neither its start marker nor inside the block is kept as text and ends all further
    ''' checking. The markers are compared on 38 characters, and neither the markers nor the
    ''' property lines are kept.
    ''' </summary>
    Public Sub HandleSrcLn(ByVal sReadLn As String)
        If sReadLn IsNot Nothing Then
            If Not g_boSkipChkForServerPDFMakerDocProps Then
                Select Case Left(sReadLn, 38)
                    Case "Start ServerPdfMaker Document Properti"
                        g_boReadingDocProps = True
                    Case "End ServerPdfMaker Document Properties"
                        g_boSkipChkForServerPDFMakerDocProps = True
                    Case Else
                        If g_boReadingDocProps Then
                            ExtractDocProp(sReadLn)
                        Else
                            g_alSrcTxtLns.Add(sReadLn)
                            g_boSkipChkForServerPDFMakerDocProps = True
                        End If
                End Select
            Else
                g_alSrcTxtLns.Add(sReadLn)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each value is cut from a fixed offset just past its label, for example "Document Title: X"
    ''' gives "X" from character 17. The label is therefore expected at the start of the line.
    ''' </summary>
    Public Sub ExtractDocProp(ByVal sDocPropLn As String)
        If InStr(sDocPropLn, "Document Creator: ") > 0 Then g_sDocCreator = Mid(sDocPropLn, 19)
        If InStr(sDocPropLn, "Document Author: ") > 0 Then g_sDocAuthor = Mid(sDocPropLn, 18)
        If InStr(sDocPropLn, "Document Title: ") > 0 Then g_sDocTitle = Mid(sDocPropLn, 17)
    End Sub

    ''' <summary>
    ''' Each setting is recognised by its label, and its value is read as the four characters after
    ''' the label and one space. "Page Font Size (pt): 10.5" reads "10.5", which lies within 7 to
    ''' 12, so 10.5 pt is used. Values out of range are ignored, but text GetDoubleFromString cannot
    ''' parse throws and ends the build.
    ''' </summary>
    Public Sub ExtractPgProp(ByVal sPgPropLn As String)
        With g_oFlightInfoDoc
            ' Any orientation line without "Landscape" means portrait, and any format line without
            ' "Letter" means A4.
            If InStr(sPgPropLn, "Page Orientation") > 0 Then
                If InStr(sPgPropLn, "Landscape") > 0 Then
                    .PageOrientation = AS_PdfDoc.PageOrientations.Landscape
                Else
                    .PageOrientation = AS_PdfDoc.PageOrientations.Portrait
                End If
            End If

            If InStr(sPgPropLn, "Page Format") > 0 Then
                If InStr(sPgPropLn, "Letter") > 0 Then
                    .PaperFormat = AS_PdfDoc.PaperFormats.Letter
                Else
                    .PaperFormat = AS_PdfDoc.PaperFormats.A4
                End If
            End If

            If InStr(sPgPropLn, "Page Font Size (pt):") > 0 Then
                Dim sTempValue As String = Mid(sPgPropLn, 22, 4)
                Dim sgTempVar As Double = GetDoubleFromString(sTempValue)

                If sgTempVar >= 7.0 And sgTempVar <= 12.0 Then .FontSzInPt = sgTempVar
            End If

            If InStr(sPgPropLn, "Page Left Margin (cm):") > 0 Then
                Dim sTempValue As String = Mid(sPgPropLn, 24, 4)
                Dim sgTempVar As Double = GetDoubleFromString(sTempValue)
                ' The margin limit reads the page width at this moment, so an orientation or
                ' format line earlier in the block changes which margins are accepted.
                If sgTempVar >= 0.01 And sgTempVar <= .PageWidthCm - 0.01 Then .PageLeftMargin = CSng(sgTempVar)
            End If

            If InStr(sPgPropLn, "Page Top Margin (cm):") > 0 Then
                Dim sTempValue As String = Mid(sPgPropLn, 23, 4)
                Dim sgTempVar As Double = GetDoubleFromString(sTempValue)
                If sgTempVar >= 0.01 And sgTempVar <= .PageHeightCm - 0.01 Then .PageTopMargin = CSng(sgTempVar)
            End If

            ' The print precision line is recognised but sets nothing.
            If InStr(sPgPropLn, "Page Print Precision") > 0 Then
            End If
        End With
    End Sub

    ''' <summary>
    ''' Reads the character after an escape, judged by its hex code. A last hex digit of 1 or 4
    ''' turns bold on, a last pair of hex digits that reads as a decimal number above 9 turns
    ''' shading on, and 255 turns both off. For example, code 17 is hex 11 and turns on both, hex 10
    ''' only shades, and hex 1A reads as 1 and does neither. Before a flag is turned on, any run
    ''' collected without it is flushed so the earlier text keeps its look. A code matching none of
    ''' these is printed as text.
    ''' </summary>
    Public Sub HandleCharFormatCode()
        If AscW(g_sRlvtChr) <> 27 Then
            Dim AccumulatingChar As String = Right(Format(Hex(AscW(g_sRlvtChr))), 1)
            If AccumulatingChar = "1" OrElse AccumulatingChar = "4" Then
                If Not g_bAccumulatingAreaBold = True And g_sAccumulatingAreaChrs <> "" Then
                    'Use the AreaIs conditions to terminate any area chars which are collected
                    g_bAreaToAddBold = False
                    g_sStoredAreaChrs = g_sAccumulatingAreaChrs
                    g_bAreaToAddBold = g_bAccumulatingAreaBold
                    g_bAreaToAddShaded = g_bAccumulatingAreaShaded
                    AddATextArea(g_sStoredAreaChrs, g_sAccumulatingAreaCharType, False)
                    g_sAccumulatingAreaChrs = ""
                    g_sStoredAreaChrs = ""
                End If
                g_bAccumulatingAreaBold = True
                g_boReadingCharFormatCode = False
            End If

            If Val(Right(Format(Hex(AscW(g_sRlvtChr))), 2)) > 9 Then
                'Shade flag detected
                If Not g_bAccumulatingAreaShaded = True And g_sAccumulatingAreaChrs <> "" Then
                    'Use the AreaIs conditions to terminate any area chars which are collected
                    g_bAreaToAddShaded = False
                    g_sStoredAreaChrs = g_sAccumulatingAreaChrs
                    g_bAreaToAddBold = g_bAccumulatingAreaBold
                    g_bAreaToAddShaded = g_bAccumulatingAreaShaded
                    AddATextArea(g_sStoredAreaChrs, g_sAccumulatingAreaCharType, False)
                    g_sAccumulatingAreaChrs = ""
                    g_sStoredAreaChrs = ""
                End If
                g_bAccumulatingAreaShaded = True
                g_boReadingCharFormatCode = False
            End If

            ' Ends both attributes: any run collected with bold or shade is flushed with its
            ' flags, and then all four flags are cleared.
            If AscW(g_sRlvtChr) = 255 Then
                If g_bAccumulatingAreaBold = True And g_sAccumulatingAreaChrs <> "" Or _
                g_bAccumulatingAreaShaded = True And g_sAccumulatingAreaChrs <> "" Then
                    'Use the AreaIs conditions to terminate any area chars which are collected
                    If g_bAccumulatingAreaBold Then
                        g_bAreaToAddBold = True
                    Else
                        g_bAreaToAddBold = False
                    End If
                    If g_bAccumulatingAreaShaded Then
                        g_bAreaToAddShaded = True
                    Else
                        g_bAreaToAddShaded = False
                    End If
                    g_sStoredAreaChrs = g_sAccumulatingAreaChrs
                    AddATextArea(g_sStoredAreaChrs, g_sAccumulatingAreaCharType, False)

                    g_sAccumulatingAreaChrs = ""
                    g_sStoredAreaChrs = ""
                End If
                g_bAccumulatingAreaBold = False
                g_bAccumulatingAreaShaded = False
                g_bAreaToAddBold = False
                g_bAreaToAddShaded = False
                g_boReadingCharFormatCode = False
            End If

            If g_boReadingCharFormatCode Then
                HandlePrintableChar()
                g_boReadingCharFormatCode = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Called once for each character after the opening '*' of a code. The position counter starts
    ''' at 1, so the image is added on the character that takes it past g_iGraphicsCodeLen, and none
    ''' of the code's characters are printed. For "**SIGN", the counter reaches 6 on the N.
    ''' </summary>
    Public Sub HandleGraphicsCode()
        Dim boResetTargetCharPosiAfterAddingGraphics As Boolean = False

        g_iGraphicsCodeCharPosi += 1
        Select Case g_iGraphicsCodeCharPosi
            Case Is >= g_iGraphicsCodeLen + 1
                ' End of graphics code reached
                Try
                    If Not IgnoreGraphicsCodes Then
                        If g_AddSignatureImage Then
                            AddImageFromBase64(g_sSignatureBase64, 15.0)
                            g_AddSignatureImage = False
                            boResetTargetCharPosiAfterAddingGraphics = True
                        ElseIf g_AddCompanyLogoImage Then
                            AddImageFromBase64(g_sCompanyLogoBase64, 10.0)
                            g_AddCompanyLogoImage = False
                        Else
                            AddImage()
                        End If
                    End If
                Catch ex As Exception
                    ' Any failure while adding the image draws the placeholder instead. The
                    ' Finally block still ends the code if the placeholder fails too.
                    AddIndicationForNoImage()
                Finally
                    g_boReadingGraphicsCode = False
                    ' After a signature only, one space is printed for each character of the code,
                    ' six for "**SIGN", so the text after it keeps its column. Logo and file
                    ' images get no such padding.
                    If boResetTargetCharPosiAfterAddingGraphics = True Then
                        g_sRlvtChr = " "
                        For iRestoreCtr As Integer = 1 To g_iGraphicsCodeCharPosi
                            HandlePrintableChar()
                        Next
                    End If
                    g_iGraphicsCodeCharPosi = 0
                End Try
        End Select
    End Sub

    ''' <summary>
    ''' Being Overridable, it lets a subclass change where file images come from. The path is PPSDir
    ''' joined to the file name with a backslash.
    ''' </summary>
    Protected Overridable Sub AddImage()
        If g_sGraphicsFileName = "" Then g_sGraphicsFileName = "Logo01.gif"
        AddImageFromFile(PPSDir & "\" & g_sGraphicsFileName)
    End Sub

#Region "Graphics Code First Add Image Functions"
    ''' <summary>
    ''' The signature passes the font size divided by 15 and the logo the font size divided by 10,
    ''' which is 0.667 and 1.0 at 10 pt. The next argument is the width of the run collected so far:
    ''' character width times its length. An empty string adds nothing, and bad Base64 is rethrown
    ''' with its message.
    ''' </summary>
    Public Sub AddImageFromBase64(ByVal sBase64 As String, ByVal scaleFactor As Double)
        If sBase64.Length > 0 Then
            Try
                Dim FromBase64 As Byte() = Convert.FromBase64String(sBase64)
                Dim imgStream As New IO.MemoryStream(FromBase64)
                g_oFlightInfoDoc.AddImageFromStream(imgStream, _
                                                    CSng(g_oFlightInfoDoc.FontSzInPt / scaleFactor), _
                                                    CSng(g_oFlightInfoDoc.CharWidthPt_ForPPSTextFormat * Len(g_sAccumulatingAreaChrs)), _
                                                    0)
            Catch ex As Exception
                Throw New Exception("Error adding image from Base64 string to flight" & vbCrLf & "Exception message:" & vbCrLf & ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Draws the embedded SELNOTIX.NoImage.png, passing the font size divided by 10. Any failure is
    ''' rethrown with the resource name.
    ''' </summary>
    Public Sub AddIndicationForNoImage()
        Try
            Dim imgStream As Stream
            imgStream = Assembly.GetExecutingAssembly.GetManifestResourceStream("SELNOTIX.NoImage.png")
            g_oFlightInfoDoc.AddImageFromStream(imgStream, CSng(g_oFlightInfoDoc.FontSzInPt / 10), 0, 0)
        Catch ex As Exception
            Throw New Exception("Error adding indication for no image from resource stream SELNOTIX.NoImage.png." & vbCrLf & vbCrLf & "Exception message:" & vbCrLf & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Every failure path falls back to the placeholder image: a missing or empty stream, a failed
    ''' fetch, or a failed add.
    ''' </summary>
    Public Sub AddImageFromDB()
        Try
            Dim imgStream As Stream = GetDBImageBLOBAsStream()
            If Not imgStream Is Nothing Then
                If imgStream.Length <> 0 Then
                    Try
                        g_oFlightInfoDoc.AddImageFromStream(imgStream, _
                                                            CSng(g_oFlightInfoDoc.FontSzInPt / 10), _
                                                            CSng(g_oFlightInfoDoc.CharWidthPt_ForPPSTextFormat * Len(g_sAccumulatingAreaChrs)), _
                                                            0)
                    Catch ex As Exception
                        AddIndicationForNoImage()
                    End Try
                Else
                    AddIndicationForNoImage()
                End If
            Else
                AddIndicationForNoImage()
            End If
        Catch ex As Exception
            AddIndicationForNoImage()
        End Try
    End Sub

    Public Sub AddImageFromFile(ByVal sFilePath As String)
        Try
            g_oFlightInfoDoc.AddImageFromFile(sFilePath, _
                                              CSng(g_oFlightInfoDoc.FontSzInPt / 10), _
                                              CSng(g_oFlightInfoDoc.CharWidthPt_ForPPSTextFormat * Len(g_sAccumulatingAreaChrs)), _
                                              0, _
                                              GraphicsTargetHeightCm)
        Catch ex As Exception
            Throw New Exception("Error adding image from file to flight info pdf. File path:" & vbCrLf & " '" & sFilePath & "'" & vbCrLf & vbCrLf & "Exception message:" & vbCrLf & ex.Message)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Rewinds a seekable stream that is not at its start, then copies the bytes one at a time
    ''' until ReadByte returns -1.
    ''' </summary>
    Public Shared Function ConvertStreamToByteBuffer(ByVal theStream As System.IO.Stream) As Byte()
        If theStream.Position > 0 And theStream.CanSeek Then
            ' go to first byte of the stream...
            theStream.Position = 0
        End If

        Dim theByte As Integer
        Dim theBytes As New System.IO.MemoryStream()
        theByte = theStream.ReadByte()
        While theByte <> -1
            theBytes.WriteByte(CType(theByte, Byte))
            theByte = theStream.ReadByte()
        End While

        Return theBytes.ToArray
    End Function

    ''' <summary>
    ''' Loads the flight log logo for the PPS name and copies the bytes of the last returned row's
    ''' FlightLogLogoFile into a new stream. With no rows, the stream stays empty.
    ''' </summary>
    Public Function GetDBImageBLOBAsStream() As System.IO.Stream
        Dim theStream As New MemoryStream()

        Dim sSQL As String = "as_WebCB_GetFlightLogLogo"

        Using theSqlConn As New SqlConnection(Legacy.DataBase.SqlConnStr(Legacy.DataBases.ASDataTrans))
            Using theSqlCmd As New SqlCommand(sSQL, theSqlConn)
                theSqlCmd.CommandType = Data.CommandType.StoredProcedure
                theSqlCmd.Parameters.AddWithValue("@PPSName", g_sPPSName)

                Using da As New SqlDataAdapter
                    da.SelectCommand = theSqlCmd

                    Dim dsImageBLOB As New DataSet
                    theSqlConn.Open()
                    da.Fill(dsImageBLOB, "tblImageBLOB")

                    Dim iRowsCount As Integer = dsImageBLOB.Tables("tblImageBLOB").Rows.Count
                    If iRowsCount > 0 Then
                        Dim fileData As Byte()
                        fileData = CType(dsImageBLOB.Tables("tblImageBLOB").Rows(iRowsCount - 1)("FlightLogLogoFile"), Byte())
                        theStream.Write(fileData, 0, fileData.Length)
                    End If
                End Using
            End Using
        End Using
        Return (theStream)
    End Function

    ''' <summary>
    ''' Adds the current character to the run being collected. A character of a different type
    ''' flushes the run as a non-final area and starts a new run with itself, so "AB" followed by a
    ''' box-drawing character sends "AB" as text before the new run begins.
    ''' </summary>
    Public Sub HandlePrintableChar()
        g_iChrOnLn += 1
        g_sCharType = GetChrType(g_sRlvtChr)

        If g_sAccumulatingAreaChrs = "" Then
            'First char in area
            g_sStoredAreaChrs = ""
            g_sAccumulatingAreaChrs &= g_sRlvtChr
            g_sAccumulatingAreaCharType = g_sCharType
        Else
            If g_sAccumulatingAreaCharType = g_sCharType Then
                g_sAccumulatingAreaChrs &= g_sRlvtChr
            Else
                'This is change of character type, and the next char in area does not belong
                g_sStoredAreaChrs = g_sAccumulatingAreaChrs
                g_bAreaToAddBold = g_bAccumulatingAreaBold
                g_bAreaToAddShaded = g_bAccumulatingAreaShaded
                AddATextArea(g_sStoredAreaChrs, g_sAccumulatingAreaCharType, False)
                g_sAccumulatingAreaChrs = g_sRlvtChr
                g_sAccumulatingAreaCharType = g_sCharType
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns "Boxdraw char" for the listed code points and "Non-boxdraw char" for any other. Runs
    ''' are grouped and drawn by these two strings.
    ''' </summary>
    Public Function GetChrType(ByVal sRlvtChr As String) As String
        Dim sCharType As String = "Boxdraw char"

        Select Case AscW(g_sRlvtChr)
            Case 176 To 181, 185, 186, 187, 188, 191, 192, 193, 194, 195, 196, 197, 198, 200, 201, 202, 203, 204, 205, 206, 217, 218, 219, 220, 223, 240, 254
            Case Else
                sCharType = "Non-boxdraw char"
        End Select

        Return sCharType
    End Function

    ''' <summary>
    ''' Draws one run. Text runs use font attribute 2, or 3 when bold; box-drawing runs go through
    ''' AddPPSBoxDrawChars_PgBreakHandled and ignore bold. A shaded run gets medium shading. When
    ''' the run ends its line, a one-space marker follows it, passing 1.3 where the run passed 0.0
    ''' and False for the two flags the run passed as True. The function always returns Nothing.
    ''' </summary>
    Public Function AddATextArea(ByVal sStoredAreaChrs As String, ByVal sCharType As String, _
                                 ByVal boLastSourceCharOnLine As Boolean) As Object
        'Desc: After an area of text is defined, this is called to render the text in the PDF document

        Dim iFontAttrib As Integer = 2
        Dim eGraycodeForShadeAndFillColor As AS_PdfDoc.BoxDrawGrayScale = AS_PdfDoc.BoxDrawGrayScale.None

        With g_oFlightInfoDoc

            If Len(sStoredAreaChrs) > 0 Then
                ' The shade should be set to dark grey.
                If g_bAreaToAddShaded Then eGraycodeForShadeAndFillColor = AS_PdfDoc.BoxDrawGrayScale.MediumShade

                If sCharType = "Non-boxdraw char" Then
                    If g_bAreaToAddBold = False Then
                        iFontAttrib = 2
                    Else
                        iFontAttrib = 3
                    End If
                End If
            End If

            Dim sNewLnMarker As String = " "

            'Add a break symbol after the last area on a source line
            If sCharType = "Non-boxdraw char" Then
                .AddSingleLineLabel_ForPPSTextFormat_PgBreakHandled(sStoredAreaChrs, _
                                              iFontAttrib, _
                                              .CharWidthPt_ForPPSTextFormat, _
                                              CSng(.FontSzInPt), _
                                              False, _
                                              0.0, _
                                              True, _
                                              True, _
                                              eGraycodeForShadeAndFillColor)
                If boLastSourceCharOnLine Then
                    .AddSingleLineLabel_ForPPSTextFormat_PgBreakHandled(sNewLnMarker, _
                                                  iFontAttrib, _
                                                  .CharWidthPt_ForPPSTextFormat, _
                                                  CSng(.FontSzInPt), _
                                                  False, _
                                                  1.3, _
                                                  False, _
                                                  False, _
                                                  eGraycodeForShadeAndFillColor)
                End If
            Else
                .AddPPSBoxDrawChars_PgBreakHandled(sStoredAreaChrs, True, True, 0.0, eGraycodeForShadeAndFillColor)
                If boLastSourceCharOnLine Then
                    .AddPPSBoxDrawChars_PgBreakHandled(sNewLnMarker, False, False, 1.3, eGraycodeForShadeAndFillColor)
                End If
            End If
        End With

        Return Nothing
    End Function

#End Region

#Region " WX briefing specific "

    ''' <summary>
    ''' Draws the heading, then one WX section per airport in the order GetFlightsAirports yields
    ''' them. An airport shared by several flights gets a section for each of them.
    ''' </summary>
    Protected Sub CreateWXBriefingPdfDoc(ByVal boNoCompanyICAOPrefix As Boolean)
        AddBriefingHeading("WX Briefing")
        For Each oApt In GetFlightsAirports()
            g_sbLogText.Append(g_oFlightInfoDoc.AddWXByAptType(oApt.Key, oApt.Value))
        Next
    End Sub

    ''' <summary>
    ''' The main heading of a briefing item of the flight: its type, the flight and its STD.
    ''' </summary>
    Private Sub AddBriefingHeading(ByVal sItemTypeText As String)
        ' The STD shown is its last six characters, and the heading text also starts the
        ' plain-text log.
        With g_oFlightInfoDoc
            .AddMainHeadingBackgroundBeam()
            .AddMainHeadingTextPart(sItemTypeText, AS_PdfDoc.MainHeadingFontStyle.HelveticaBold12pt)
            .AddMainHeadingTextPart(" for flight", AS_PdfDoc.MainHeadingFontStyle.Helvetica10pt)
            .AddMainHeadingTextPart(" " & g_sFlightLogID & " ", AS_PdfDoc.MainHeadingFontStyle.HelveticaBold12pt)
            .AddMainHeadingTextPart("(STD " & Right(g_sSTD, 6) & ")", AS_PdfDoc.MainHeadingFontStyle.Helvetica10pt)
            .LineSpace(2, 10.0F)
        End With
        g_sbLogText.Append(sItemTypeText & " for flight " & g_sFlightLogID & vbCrLf)
    End Sub

    ''' <summary>
    ''' The airports of the item's flights, each with its section heading type: departure,
    ''' destination, alternates, EXOPS alternates and adequate airports. An ad hoc flight is made
    ''' from the values of its row, any other from its flight log.
    ''' </summary>
    Private Function GetFlightsAirports() As List(Of KeyValuePair(Of AS_PdfDoc.SectionHeadingType, Airport))
        ' Airports come flight by flight in row order: each flight gives departure, destination,
        ' alternates, EXOPS alternates and adequate airports. The single departure and destination
        ' are wrapped in one-element arrays so that the AddAll lambda, which appends to
        ' lstAirports, takes them like the collections.
        Dim lstAirports As New List(Of KeyValuePair(Of AS_PdfDoc.SectionHeadingType, Airport))
        Dim AddAll = Sub(eType As AS_PdfDoc.SectionHeadingType, oAirports As IEnumerable)
                         For Each oApt As Airport In oAirports
                             lstAirports.Add(New KeyValuePair(Of AS_PdfDoc.SectionHeadingType, Airport)(eType, oApt))
                         Next
                     End Sub
        For Each oDataRow As DataRow In g_dtFlightsData.Rows
            Dim oFlight As Flight
            ' An ad hoc row must hold every column read here, and CStr throws on a DBNull in any
            ' of them. The other branch needs only the row's ID column.
            If AdHocFlight Then
                oFlight = New Flight(g_sPPSName, CStr(oDataRow("FlightLogID")), CStr(oDataRow("DepApt")), CStr(oDataRow("SchTimeDep")), CStr(oDataRow("DestApt")),
                                     CStr(oDataRow("CurAlternApt")), CStr(oDataRow("CurFIR")), CStr(oDataRow("MinFL")), CStr(oDataRow("MaxFL")), g_boHideFIRNOTAMs,
                                     False, False, CStr(oDataRow("EXOPSAltApts")), CStr(oDataRow("CurAdeqApt")))
            Else
                oFlight = New Flight(CInt(oDataRow("ID")), g_boHideFIRNOTAMs)
            End If
            AddAll(AS_PdfDoc.SectionHeadingType.DepartureAirport, {oFlight.DepartureAirport})
            AddAll(AS_PdfDoc.SectionHeadingType.DestinationAirport, {oFlight.DestinationAirport})
            AddAll(AS_PdfDoc.SectionHeadingType.AlternateAirport, oFlight.AlternateAirports)
            AddAll(AS_PdfDoc.SectionHeadingType.EROPSAltApt, oFlight.c_oEXOPSAltApts)
            AddAll(AS_PdfDoc.SectionHeadingType.AdequateAirport, oFlight.AdequateAirports)
        Next
        Return lstAirports
    End Function

#End Region

#Region " NOTAMs specific "

    ''' <summary>
    ''' Queries the NOTAMs of each airport separately and hands the rows to AddNOTAMsByAptType
    ''' together with the section type.
    ''' </summary>
    Protected Sub CreateNOTAMBriefingPdfDoc(ByVal boNoCompanyICAOPrefix As Boolean)
        AddBriefingHeading("NOTAM Briefing")
        For Each oApt In GetFlightsAirports()
            g_sbLogText.Append(g_oFlightInfoDoc.AddNOTAMsByAptType(oApt.Key, oApt.Value, GetAirportNOTAMs(oApt.Value.ICAO)))
        Next
    End Sub

    ''' <summary>
    ''' The NOTAMs of an airport, in the columns that AddNOTAMsByAptType reads: id, location, text
    ''' and Q code.
    ''' </summary>
    Private Function GetAirportNOTAMs(ByVal sICAO As String) As DataRow()
        ' The ICAO is sent as a parameter, with Nothing sent as an empty string.
        ' SqlDataAdapter.Fill opens and closes the connection itself. Rows come back ordered by
        ' ID, and Select() with no filter returns all of them.
        Dim dt As New DataTable
        Using cn As New SqlConnection(SelnoTix.Legacy.DataBase.SqlConnStr(SelnoTix.Legacy.DataBases.DrasaVia)),
              da As New SqlDataAdapter("SELECT ID, ICAO, TEXT, QCODE FROM NOTAM WHERE ICAO = @ICAO ORDER BY ID", cn)
            da.SelectCommand.Parameters.AddWithValue("@ICAO", If(sICAO, ""))
            da.Fill(dt)
        End Using
        Return dt.Select()
    End Function

#End Region

#Region " Short ATC specific "

    ''' <summary>
    ''' Sets up and builds a short ATC item on an existing instance, and its order of steps matters.
    ''' The fields are set and the group flag and prefix decided; then GetDataNeeded fills
    ''' g_dtFlightsData before CreateItemType draws from it. The customer flag must already be set
    ''' for the message branch of GetDataNeeded.
    ''' </summary>
    Public Sub ConstructShortATC( _
                ByVal sPPSName As String, _
                ByVal sFltName As String, _
                ByVal sSTD As String, _
                ByVal sFltIDInt As String, _
                ByVal sMissionID As String, _
                ByVal boUseICAOFlightLogPrefixOnMainPg As Boolean)

        g_oFlightInfoDoc = New AS_PdfDoc

        g_sFlightLogID = sFltName
        g_enCBInfType = ItemTypes.ATCShort
        g_sFlightIDInts = sFltIDInt
        g_sPPSName = sPPSName

        ' A group is recognised only by the flight name "FLIGHTGROUP", in any letter case.
        If UCase(g_sFlightLogID) = "FLIGHTGROUP" Then
            g_boFlightGroup = True
            g_oFlightInfoDoc.FlightGroup = True
        End If

        g_sSTD = sSTD
        If sMissionID <> "" Then
            g_boUseMissions = True
            g_sMissionIDInt = sMissionID
        Else
            g_boUseMissions = False
        End If

        g_boUseICAOFlightLogPrefixOnMainPg = boUseICAOFlightLogPrefixOnMainPg
        If Not g_boFlightGroup Then
            If Not g_boUseICAOFlightLogPrefixOnMainPg Then
                ' Drops the three-character prefix, so "ABC123" becomes "123". A name shorter than
                ' three characters makes Substring throw.
                g_sFlightLogID = g_sFlightLogID.Substring(3)
            End If
        End If

        GetDataNeeded()

        Dim boNoCompanyICAOPrefix As Boolean = False

        If Not g_boUseICAOFlightLogPrefixOnMainPg Then
            boNoCompanyICAOPrefix = True
        End If

        CreateItemType(False, boNoCompanyICAOPrefix)
    End Sub

    ''' <summary>
    ''' Draws a heading, a list of the group's flights when there is a group, one fixed-width block
    ''' per flight, an end note and the bookmark. Each row is loaded again as a Flight by its ID, to
    ''' label it and to look up its stored message.
    ''' </summary>
    Protected Overridable Sub CreateShortATCPdfDoc(Optional ByVal boNoCompanyICAOPrefix = False)
        With g_oFlightInfoDoc
            .AddMainHeadingBackgroundBeam()

            Dim sItemTypeText As String

            ' A single flight, or a group drawn without compacting, gets the singular heading with
            ' flight id and STD. A compacted group gets the plural heading and a list of flight
            ' labels.
            If Not g_boFlightGroup OrElse _
                     g_boNoFlightGroupInfoCompacting Then
                'Single flight or no compacting, so plural and space not needed
                sItemTypeText = "Short ICAO ATC Flight Plan"
                .AddMainHeadingTextPart(sItemTypeText, _
                    AS_PdfDoc.MainHeadingFontStyle.HelveticaBold12pt)
                .AddMainHeadingTextPart(" for flight", _
                    AS_PdfDoc.MainHeadingFontStyle.Helvetica10pt)
                .AddMainHeadingTextPart(" " & g_sFlightLogID & " ", _
                    AS_PdfDoc.MainHeadingFontStyle.HelveticaBold12pt)
                .AddMainHeadingTextPart("(STD " & _
                    Right(g_sSTD, 6) & ")", _
                    AS_PdfDoc.MainHeadingFontStyle.Helvetica10pt)
                .LineSpace(2, 10.0F)

                g_sbLogText.Append("Loaded " & sItemTypeText & "for flight log " & _
                    g_sFlightLogID & ":" & vbCrLf & vbCrLf)

                g_sbLogText.Append(sItemTypeText & "for flight " & _
                                   g_sFlightLogID & vbCrLf & vbCrLf)
            Else
                'Multiple flights in flight group, and compacting used, so plural and space needed
                sItemTypeText = "Short ICAO ATC Flight Plans"
                .AddMainHeadingTextPart(sItemTypeText, _
                    AS_PdfDoc.MainHeadingFontStyle.HelveticaBold12pt)
                .AddMainHeadingTextPart(" for", _
                    AS_PdfDoc.MainHeadingFontStyle.Helvetica10pt)
                .AddMainHeadingTextPart(" Flight Group", _
                    AS_PdfDoc.MainHeadingFontStyle.HelveticaBold12pt)

                .LineSpace(2, 10.0F)
                .AddSingleLineLabel( _
                  "Flight group flights:", _
                  AS_PdfDoc.dpfFontNames.Helvetica, _
                  AS_PdfDoc.dpfAlignOptions.Left, _
                  8.0F, False, 0.0F, False)
                .VerticalPixelAdvance(5)

                Dim sTextForMultiFltLog As String = ""

                For Each sCurrentFlt As String In TextFxs.GetFlightsLabels(g_dtFlightsData, True, boNoCompanyICAOPrefix)
                    .AddSingleLineLabel( _
                      sCurrentFlt, _
                      AS_PdfDoc.dpfFontNames.Helvetica, _
                      AS_PdfDoc.dpfAlignOptions.Left, _
                      8.0F, False, 0.0F, False)
                    .VerticalPixelAdvance(3)

                    sTextForMultiFltLog &= sCurrentFlt & vbCrLf
                Next

                .LineSpace(1, 10.0F)

                g_sbLogText.Append("Loaded " & sItemTypeText & "s for flight group:" & vbCrLf & vbCrLf)

                g_sbLogText.Append(sItemTypeText & "s for flight group" & vbCrLf & vbCrLf)
            End If

            Dim oDataRow As System.Data.DataRow
            Dim oFLight As Flight
            Dim sATCText As String = ""

            For Each oDataRow In g_dtFlightsData.Rows
                oFLight = New Flight(CInt(oDataRow.Item("ID")), False, False, False)

                .LineSpace(1, 10.0F)

                If g_boFlightGroup Then
                    Dim sTextForCurrentFlt As String = "Flight " & _
                        TextFxs.GetFlightLabel( _
                            oFLight.FlightLogID, _
                            oFLight.STD, False, boNoCompanyICAOPrefix)
                    .AddSectionHeadingNONApt(sTextForCurrentFlt, 0, "", 10.0F)
                    g_sbLogText.Append(vbCrLf & sTextForCurrentFlt)
                    .LineSpace(1, 10.0F)
                End If

                ' The stored message is used only when the list exists, holds the flight and its
                ' entry is not empty; in every other case the text is built from the row.
                If IsNothing(g_slTelrerexFPLMsgs) Then
                    sATCText = GetShortATCText(oDataRow)
                ElseIf g_slTelrerexFPLMsgs.Contains(oFLight.FlightLogID) Then
                    sATCText = CType(g_slTelrerexFPLMsgs.Item(oFLight.FlightLogID), String)
                    If sATCText = "" Then sATCText = GetShortATCText(oDataRow)
                Else
                    sATCText = GetShortATCText(oDataRow)
                End If

                g_oFlightInfoDoc.AddFixedWidthFontTextArea_PgBreakHandled(sATCText, False, 10, False)

                g_sbLogText.Append(sATCText & vbCrLf & vbCrLf)
            Next

            .AddNoteTextArea_PgBreakHandled("End of " & sItemTypeText, ceTe.DynamicPDF.TextAlign.Right, ceTe.DynamicPDF.Font.HelveticaBold, ceTe.DynamicPDF.CmykColor.Black, 8)

            g_sbLogText.Append("End of " & sItemTypeText)

            If g_sBookmark.Length > 0 Then
                Dim sBookmark As String = "Short ATC"
                If g_sFlightGroupBookmarkIndex <> "" Then sBookmark &= " (" & ArabicToRomanFlightRelevanceRef(g_sFlightGroupBookmarkIndex) & ")"
                .AddBookmark(sBookmark, False)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Assembles the ICAO flight plan message from the row's ATC columns, one dash-led field per
    ''' line. For example, ATCID "ABC123", rule "I", type "S", TOA "B738", wake "M", equipment
    ''' "SDFG", SSR "S" and no aircraft count give "(FPL-ABC123-IS" and "-B738/M-SDFG/S". Departure
    ''' "ABCD" at "1200" gives "-ABCD1200". Empty additional info is written as "0", and an empty
    ''' PIC as "C/0".
    ''' </summary>
    Public Function GetShortATCText(ByVal oRow As System.Data.DataRow) As String
        With oRow
            Dim sATCID As String = .Item("ATCID").ToString
            Dim sFlightRule As String = .Item("ATCRule").ToString
            Dim sFLightType As String = .Item("ATCType").ToString
            Dim sNumAircraft As String = .Item("ATCNum").ToString
            Dim sTOA As String = .Item("TOA").ToString
            Dim sWTC As String = .Item("ATCWake").ToString
            Dim sEquip As String = .Item("ATCEqui").ToString
            Dim sSSR As String = .Item("ATCSSR").ToString
            Dim sDepApt As String = .Item("ATCDep").ToString
            Dim sTime As String = .Item("ATCTime").ToString
            Dim sSpeed As String = .Item("ATCSpeed").ToString
            Dim sFlightLevel As String = .Item("ATCFL").ToString
            ' Line breaks inside the route and the additional info are removed so that each stays
            ' on its own message line.
            Dim sRoute As String = Replace(.Item("ATCRoute").ToString, vbCrLf, "")
            Dim sDestApt As String = .Item("ATCDest").ToString
            Dim sTimeEnRoute As String = .Item("ATCEET").ToString
            Dim sAlternate1 As String = .Item("ATCAlt1").ToString
            Dim sAlternate2 As String = .Item("ATCAlt2").ToString
            Dim sAdditInfo As String = Replace(.Item("ATCInfo").ToString, vbCrLf, "")
            Dim sEndur As String = .Item("ATCEndu").ToString
            Dim sPers As String = .Item("ATCPers").ToString
            Dim sSatComRadio As String = UCase(.Item("ATCRadi").ToString)
            Dim sSurvEQ As String = UCase(.Item("ATCSurv").ToString)
            Dim sInflitaions As String = UCase(.Item("ATCJack").ToString)
            Dim sDingyLightCov As String = .Item("ATCDing").ToString
            Dim sDingyCap As String = .Item("ATCCap").ToString
            Dim sDingyColor As String = UCase(.Item("ATCCover").ToString)
            Dim sDingyColo As String = .Item("ATCColo").ToString
            Dim sAccoComp As String = .Item("ATCAcco").ToString
            Dim sRemarks As String = .Item("ATCRem").ToString
            Dim sPIC As String = .Item("ATCPIC").ToString

            If sAdditInfo = "" Then sAdditInfo = "0"

            'this block takes what was coming from DB presumed to be in system and internal format'
            'and converts to external or "Flight Plan" format'

            Dim sTAnswer As Object = String.Empty

            sTAnswer += "(FPL-" & sATCID & "-" & sFlightRule & sFLightType & vbCrLf & _
                        "-" & sNumAircraft & sTOA & "/" & sWTC & "-" & sEquip & "/" & sSSR & vbCrLf & _
                        "-" & sDepApt & sTime & vbCrLf & _
                        "-" & sSpeed & sFlightLevel & " " & sRoute & vbCrLf & _
                        "-" & sDestApt & sTimeEnRoute & " " & sAlternate1 & " " & sAlternate2 & vbCrLf & _
                        "-" & RTrim(sAdditInfo) & vbCrLf & _
                        "-E/" & sEndur & " P/"

            Dim stAnsSE As String = sPers
            ' Persons on board are padded to three digits: "5" becomes "005" and "12" becomes
            ' "012". Empty and longer values are written as they are.
            Select Case Len(sPers)
                Case 1
                    stAnsSE = "00" & sPers
                Case 2
                    stAnsSE = "0" & sPers
                Case 0
                Case 3
            End Select

            sTAnswer += stAnsSE & " R/" & sSatComRadio

            Dim boAddS As Boolean = False
            ' The S/ group is written only when the survival equipment contains P, D, M or J, and
            ' then the whole upper-cased value is written. The J/ group likewise needs L, F, U, V
            ' or J.
            If sSurvEQ <> "" Then
                If InStr(sSurvEQ, "P") > 0 Then boAddS = True
                If InStr(sSurvEQ, "D") > 0 Then boAddS = True
                If InStr(sSurvEQ, "M") > 0 Then boAddS = True
                If InStr(sSurvEQ, "J") > 0 Then boAddS = True
            End If

            If boAddS Then sTAnswer += " S/" & sSurvEQ

            Dim boAddJ As Boolean = False
            If sInflitaions <> "" Then
                If InStr(sInflitaions, "L") > 0 Then boAddJ = True
                If InStr(sInflitaions, "F") > 0 Then boAddJ = True
                If InStr(sInflitaions, "U") > 0 Then boAddJ = True
                If InStr(sInflitaions, "V") > 0 Then boAddJ = True
                If InStr(sInflitaions, "J") > 0 Then boAddJ = True
            End If
            If boAddJ Then sTAnswer += " J/" & sInflitaions

            ' Support for entering up to 3 digits into Dingy Capacity and for blank Dingy Cover
            Dim boAddD As Boolean = False
            Dim sTAnsD As String = ""
            ' For the dinghy count, an empty value, "0" or "00" leaves out the D/ group, and a
            ' single digit is padded, so "2" becomes "02". A longer value still writes the group,
            ' with an empty count. Capacity is padded to three digits, and a cover of "C" adds " C
            ' " before the colour.
            Select Case Len(Trim(sDingyLightCov))
                Case 0
                    boAddD = True
                Case 1
                    If sDingyLightCov <> "0" Then
                        sTAnsD = "0" & sDingyLightCov
                    Else
                        boAddD = True
                    End If
                Case 2
                    If sDingyLightCov <> "00" Then
                        sTAnsD = sDingyLightCov
                    Else
                        boAddD = True
                    End If
            End Select

            If Not boAddD Then
                Dim sTAnsdingyCap As String = ""
                Select Case Len(Trim(sDingyCap))
                    Case 1
                        sTAnsdingyCap = "00" & sDingyCap
                    Case 2
                        sTAnsdingyCap = "0" & sDingyCap
                    Case 3
                        sTAnsdingyCap = sDingyCap
                    Case 0
                End Select

                Dim sTAnscover As String
                If sDingyColor = "C" Then
                    sTAnscover = " C " & sDingyColo
                Else
                    sTAnscover = " " & sDingyColo
                End If

                sTAnswer += " D/" & sTAnsD & " " & sTAnsdingyCap & sTAnscover
            End If

            sTAnswer += vbCrLf & "A/" & sAccoComp

            Dim sTANRMK As String = ""
            ' Remarks, when present, go before the PIC on the last line as " N/…"; the closing
            ' parenthesis ends the message.
            If sRemarks <> "" Then sTANRMK = " N/" & sRemarks & " "
            If sPIC = "" Then sPIC = "0"
            sTAnswer += vbCrLf & sTANRMK & "C/" & sPIC & ")"

            Return sTAnswer
        End With
    End Function

#End Region

#Region " Full ATC form specific "

    ''' <summary>
    ''' Stamps row 0 onto page 1 of a template PDF at fixed positions. Codes go one character per
    ''' box, 0.5 apart, free text goes into areas, and boxes for equipment not carried are crossed
    ''' out. The template name comes from the row or My.Settings, and its folder from the row or the
    ''' application base directory, always resolved through ProjectFileGetFullPath.
    ''' </summary>
    Protected Sub CreateFullATCFormPdfDoc()
        ' Route text can contain a string exactly 200 chars long followed by ascii 10 and ascii 13
        ' These are removed, so route text is string of 200

        Dim oRow As DataRow = g_dtFlightsData.Rows(0)
        With oRow
            Dim sATCID As String = .Item("ATCID").ToString
            Dim sFlightRule As String = .Item("ATCRule").ToString
            Dim sFLightType As String = .Item("ATCType").ToString
            Dim sNumAircraft As String = .Item("ATCNum").ToString
            Dim sTOA As String = .Item("TOA").ToString
            Dim sWTC As String = .Item("ATCWake").ToString
            Dim sEquip As String = .Item("ATCEqui").ToString
            Dim sSSR As String = .Item("ATCSSR").ToString
            Dim sDepApt As String = .Item("ATCDep").ToString
            Dim sTime As String = .Item("ATCTime").ToString
            Dim sSpeed As String = .Item("ATCSpeed").ToString
            Dim sFlightLevel As String = .Item("ATCFL").ToString
            Dim sRoute As String = .Item("ATCRoute").ToString
            sRoute = Trim(sRoute)
            sRoute = Replace(sRoute, vbCr, "")
            sRoute = Replace(sRoute, vbLf, "")

            Dim sDestApt As String = .Item("ATCDest").ToString
            Dim sTimeEnRoute As String = .Item("ATCEET").ToString
            Dim sAlternate1 As String = .Item("ATCAlt1").ToString
            Dim sAlternate2 As String = .Item("ATCAlt2").ToString
            Dim sAdditInfo As String = .Item("ATCInfo").ToString
            Dim sEndur As String = .Item("ATCEndu").ToString
            Dim sPers As String = .Item("ATCPers").ToString
            Dim sSatComRadio As String = UCase(.Item("ATCRadi").ToString)
            Dim sSurvEQ As String = UCase(.Item("ATCSurv").ToString)
            Dim sInflitaions As String = UCase(.Item("ATCJack").ToString)
            Dim sDingyLightCov As String = .Item("ATCDing").ToString
            Dim sDingyCap As String = .Item("ATCCap").ToString
            Dim sDingyColor As String = UCase(.Item("ATCCover").ToString)
            Dim sDingyColo As String = .Item("ATCColo").ToString
            Dim sAccoComp As String = .Item("ATCAcco").ToString
            Dim sRemarks As String = Trim(.Item("ATCRem").ToString)
            Dim sPIC As String = .Item("ATCPIC").ToString
            Dim sPDFTemplate As String = .Item("PDFTemplate").ToString
            Dim sPDFTemplateFolder As String = .Item("PDFTemplateFolder").ToString

            ' Start PDF doc and use template PDF doc
            With g_oFlightInfoDoc
                If String.IsNullOrEmpty(sPDFTemplate) Then sPDFTemplate = My.Settings.FullICAOATCForm_PDF_FileName

                .AddPageFromExistingPDFFile(ProjectFileGetFullPath(sPDFTemplate, sPDFTemplateFolder), 1)

                '**************************************'
                '* Type of flight plan *'
                If Len(sATCID) > 0 Then
                    ' Only the first seven characters of the aircraft id are placed; Mid past the
                    ' end of a shorter id yields empty strings.
                    .AddFullICAOATC_CharLabel(Left(sATCID, 1), 6.5F, 3.86F)
                    .AddFullICAOATC_CharLabel(Mid(sATCID, 2, 1), 7.0F, 3.86F)
                    .AddFullICAOATC_CharLabel(Mid(sATCID, 3, 1), 7.5F, 3.86F)
                    .AddFullICAOATC_CharLabel(Mid(sATCID, 4, 1), 8.0F, 3.86F)
                    .AddFullICAOATC_CharLabel(Mid(sATCID, 5, 1), 8.5F, 3.86F)
                    .AddFullICAOATC_CharLabel(Mid(sATCID, 6, 1), 9.0F, 3.86F)
                    .AddFullICAOATC_CharLabel(Mid(sATCID, 7, 1), 9.5F, 3.86F)
                End If

                If Len(sFlightRule) > 0 Then .AddFullICAOATC_CharLabel(sFlightRule, 13.5F, 3.86F)
                If Len(sFLightType) > 0 Then .AddFullICAOATC_CharLabel(sFLightType, 17.5F, 3.86F)

                ' A one-digit aircraft count gets a leading zero; counts of three or more digits
                ' are not drawn.
                Select Case Len(sNumAircraft)
                    Case 1
                        .AddFullICAOATC_CharLabel("0", 2.0F, 4.86F)
                        .AddFullICAOATC_CharLabel(sNumAircraft, 2.5F, 4.86F)
                    Case 2
                        .AddFullICAOATC_CharLabel(Left(sNumAircraft, 1), 2.0F, 4.86F)
                        .AddFullICAOATC_CharLabel(Right(sNumAircraft, 1), 2.5F, 4.86F)
                    Case 0
                End Select

                Dim iXPos As Single
                If Len(sTOA) > 0 Then
                    iXPos = 3.9F
                    .AddFullICAOATC_CharLabel(Left(sTOA, 1), iXPos, 4.86F)
                    .AddFullICAOATC_CharLabel(Mid(sTOA, 2, 1), CSng(iXPos + 0.5), 4.86F)
                    .AddFullICAOATC_CharLabel(Mid(sTOA, 3, 1), iXPos + 1, 4.86F)
                    .AddFullICAOATC_CharLabel(Mid(sTOA, 4, 1), CSng(iXPos + 1.5), 4.86F)
                End If

                If Len(sWTC) > 0 Then
                    iXPos = 7.7F
                    .AddFullICAOATC_CharLabel(sWTC, iXPos, 4.86F)
                End If

                Dim sTempStr As String
                Dim iEquiLen As Integer
                Dim iSizeOfTextField As Single = 11
                Dim boInsufficientSpace As Boolean = False

                If Len(sEquip) > 0 Then
                    iXPos = 9.95F
                    sEquip &= "/"
                    If Len(sSSR) > 0 Then sEquip &= sSSR
                    iEquiLen = sEquip.Length
                    ' Equipment plus "/" and SSR fits at 11 pt up to 33 characters. From 34 to 36
                    ' characters 10 pt is used, from 37 to 40 9 pt, and anything longer draws the
                    ' red insufficient-space message. With empty equipment, the SSR is not drawn
                    ' either.
                    If iEquiLen > 33 Then
                        Select Case iEquiLen
                            Case Is < 37
                                iSizeOfTextField = 10
                            Case Is < 41
                                iSizeOfTextField = 9
                            Case Is > 40
                                boInsufficientSpace = True
                        End Select
                    End If

                    If boInsufficientSpace Then
                        sTempStr = String.Format(My.Resources.TextResources.FltInfoPdf_InsufficientSpace_Message_Equipment, Environment.NewLine)
                        .AddFullICAOATC_TextLabel(sTempStr, iXPos, 4.86F, 42, ceTe.DynamicPDF.Font.CourierBold, 11, ceTe.DynamicPDF.CmykColor.Red)
                    Else
                        .AddFullICAOATC_TextLabel(sEquip, iXPos, 4.86F, 11, ceTe.DynamicPDF.Font.CourierBold, iSizeOfTextField, ceTe.DynamicPDF.CmykColor.Black)
                    End If
                End If

                '**************************************'
                '* FLIGHT DETAILS *'
                '*******************'
                boInsufficientSpace = False
                If Len(sDepApt) > 0 Then
                    .AddFullICAOATC_CharLabel(Left(sDepApt, 1), 3.5F, 5.86F)
                    .AddFullICAOATC_CharLabel(Mid(sDepApt, 2, 1), 4.0F, 5.86F)
                    .AddFullICAOATC_CharLabel(Mid(sDepApt, 3, 1), 4.5F, 5.86F)
                    .AddFullICAOATC_CharLabel(Mid(sDepApt, 4, 1), 5.0F, 5.86F)
                End If

                If Len(sTime) > 0 Then
                    .AddFullICAOATC_CharLabel(Left(sTime, 1), 8.0F, 5.86F)
                    .AddFullICAOATC_CharLabel(Mid(sTime, 2, 1), 8.5F, 5.86F)
                    .AddFullICAOATC_CharLabel(Mid(sTime, 3, 1), 9.0F, 5.86F)
                    .AddFullICAOATC_CharLabel(Mid(sTime, 4, 1), 9.5F, 5.86F)
                End If

                If Len(sSpeed) > 0 Then
                    .AddFullICAOATC_CharLabel(Left(sSpeed, 1), 2.0F, 6.86F)
                    .AddFullICAOATC_CharLabel(Mid(sSpeed, 2, 1), 2.5F, 6.86F)
                    .AddFullICAOATC_CharLabel(Mid(sSpeed, 3, 1), 3.0F, 6.86F)
                    .AddFullICAOATC_CharLabel(Mid(sSpeed, 4, 1), 3.5F, 6.86F)
                    .AddFullICAOATC_CharLabel(Mid(sSpeed, 5, 1), 4.0F, 6.86F)
                End If

                If Len(sFlightLevel) > 0 Then
                    .AddFullICAOATC_CharLabel(Left(sFlightLevel, 1), 5.0F, 6.86F)
                    .AddFullICAOATC_CharLabel(Mid(sFlightLevel, 2, 1), 5.5F, 6.86F)
                    .AddFullICAOATC_CharLabel(Mid(sFlightLevel, 3, 1), 6.0F, 6.86F)
                    .AddFullICAOATC_CharLabel(Mid(sFlightLevel, 4, 1), 6.5F, 6.86F)
                    .AddFullICAOATC_CharLabel(Mid(sFlightLevel, 5, 1), 7.0F, 6.86F)
                End If
                Dim iFontSizeInPt As Double = 9
                Dim dLineSpace As Double = 6.9
                ' AddFullICAOATC_TextArea returns the text that did not fit, and that text feeds
                ' the next line. The route starts at x 8 with width 11.6 at 6.9 and continues on
                ' five full lines at 7.4, 7.9, 8.4, 8.9 and 9.4. It ends on a shorter line at 9.9
                ' only if at most 86 characters remain; otherwise the red message is drawn there.
                sTempStr = .AddFullICAOATC_TextArea(sRoute, 8, CSng(dLineSpace), 11.6F, CSng(iFontSizeInPt))

                For iCtr As Integer = 0 To 4
                    dLineSpace = AddHalfLineHeight(dLineSpace)
                    sTempStr = .AddFullICAOATC_TextArea(sTempStr, 1.5F, CSng(dLineSpace), 18.1F, CSng(iFontSizeInPt))
                Next

                dLineSpace = AddHalfLineHeight(dLineSpace)
                If sTempStr.Length <= 86 Then
                    'Use only if sufficient space in last righthand line for T/P: label and temperature value
                    sTempStr = .AddFullICAOATC_TextArea(sTempStr, 1.5F, CSng(dLineSpace), 16.4F, CSng(iFontSizeInPt))
                Else
                    'Make recommendation for insufficient space in last righthand line for T/P: label and temperature value
                    .AddFullICAOATC_TextLabel(My.Resources.TextResources.FltInfoPdf_InsufficientSpace_Message, 1.5F, CSng(dLineSpace), 16.4F, ceTe.DynamicPDF.Font.HelveticaBold, CSng(iFontSizeInPt), ceTe.DynamicPDF.CmykColor.Red)
                End If

                If Len(sDestApt) > 0 Then
                    .AddFullICAOATC_CharLabel(Left(sDestApt, 1), 3.5F, 11.16F)
                    .AddFullICAOATC_CharLabel(Mid(sDestApt, 2, 1), 4.0F, 11.16F)
                    .AddFullICAOATC_CharLabel(Mid(sDestApt, 3, 1), 4.5F, 11.16F)
                    .AddFullICAOATC_CharLabel(Mid(sDestApt, 4, 1), 5.0F, 11.16F)
                End If

                If Len(sTimeEnRoute) > 0 Then
                    .AddFullICAOATC_CharLabel(Left(sTimeEnRoute, 1), 8.0F, 11.16F)
                    .AddFullICAOATC_CharLabel(Mid(sTimeEnRoute, 2, 1), 8.5F, 11.16F)
                    .AddFullICAOATC_CharLabel(Mid(sTimeEnRoute, 3, 1), 9.0F, 11.16F)
                    .AddFullICAOATC_CharLabel(Mid(sTimeEnRoute, 4, 1), 9.5F, 11.16F)
                End If

                If Len(sAlternate1) > 0 Then
                    .AddFullICAOATC_CharLabel(Left(sAlternate1, 1), 12.0F, 11.16F)
                    .AddFullICAOATC_CharLabel(Mid(sAlternate1, 2, 1), 12.5F, 11.16F)
                    .AddFullICAOATC_CharLabel(Mid(sAlternate1, 3, 1), 13.0F, 11.16F)
                    .AddFullICAOATC_CharLabel(Mid(sAlternate1, 4, 1), 13.5F, 11.16F)
                End If

                If Len(sAlternate2) > 0 Then
                    .AddFullICAOATC_CharLabel(Left(sAlternate2, 1), 16.01F, 11.16F)
                    .AddFullICAOATC_CharLabel(Mid(sAlternate2, 2, 1), 16.51F, 11.16F)
                    .AddFullICAOATC_CharLabel(Mid(sAlternate2, 3, 1), 17.01F, 11.16F)
                    .AddFullICAOATC_CharLabel(Mid(sAlternate2, 4, 1), 17.51F, 11.16F)
                End If

                dLineSpace = 12.23
                Dim sgFontSizeInPt As Single = 9
                ' The additional info follows the same pattern from 12.23: four full lines from
                ' 12.73 to 14.23, then the shorter last line at 14.73.
                sTempStr = .AddFullICAOATC_TextArea(sAdditInfo, 1.99F, CSng(dLineSpace), 17.6F, sgFontSizeInPt)

                For iCtr As Integer = 0 To 3
                    dLineSpace = AddHalfLineHeight(dLineSpace)

                    sTempStr = .AddFullICAOATC_TextArea(sTempStr, 1.5F, CSng(dLineSpace), 18.1F, sgFontSizeInPt)
                Next

                dLineSpace = AddHalfLineHeight(dLineSpace)
                If sTempStr.Length <= 86 Then
                    'Use only if sufficient space in last righthand line for T/P: label and temperature value
                    sTempStr = .AddFullICAOATC_TextArea(sTempStr, 1.5F, CSng(dLineSpace), 16.4F, sgFontSizeInPt)
                Else
                    'Make recommendation for insufficient space in last righthand line for T/P: label and temperature value
                    .AddFullICAOATC_TextLabel(My.Resources.TextResources.FltInfoPdf_InsufficientSpace_Message, 1.5F, CSng(dLineSpace), 16.4F, ceTe.DynamicPDF.Font.HelveticaBold, sgFontSizeInPt, ceTe.DynamicPDF.CmykColor.Red)
                End If

                If Len(sEndur) > 0 Then
                    .AddFullICAOATC_CharLabel(Left(sEndur, 1), 3.5F, 16.37F)
                    .AddFullICAOATC_CharLabel(Mid(sEndur, 2, 1), 4.0F, 16.37F)
                    .AddFullICAOATC_CharLabel(Mid(sEndur, 3, 1), 4.5F, 16.37F)
                    .AddFullICAOATC_CharLabel(Mid(sEndur, 4, 1), 5.0F, 16.37F)
                End If

                ' Persons on board fill three boxes, so "7" becomes 0, 0, 7; longer values are not
                ' drawn.
                Select Case Len(sPers)
                    Case 1
                        .AddFullICAOATC_CharLabel("0", 8, 16.37F)
                        .AddFullICAOATC_CharLabel("0", 8.5F, 16.37F)
                        .AddFullICAOATC_CharLabel(sPers, 9.0F, 16.37F)
                    Case 2
                        .AddFullICAOATC_CharLabel("0", 8.0F, 16.37F)
                        .AddFullICAOATC_CharLabel(Left(sPers, 1), 8.5F, 16.37F)
                        .AddFullICAOATC_CharLabel(Right(sPers, 1), 9.0F, 16.37F)
                    Case 3
                        .AddFullICAOATC_CharLabel(Left(sPers, 1), 8.0F, 16.37F)
                        .AddFullICAOATC_CharLabel(Mid(sPers, 2, 1), 8.5F, 16.37F)
                        .AddFullICAOATC_CharLabel(Right(sPers, 1), 9.0F, 16.37F)
                    Case 0
                End Select

                ' Cross out boxes for radio equipment not carried
                If InStr(sSatComRadio, "U") <= 0 Then .CrossOutBox(15.01F, 16.29F)
                If InStr(sSatComRadio, "V") <= 0 Then .CrossOutBox(16.51F, 16.29F)
                If InStr(sSatComRadio, "E") <= 0 Then .CrossOutBox(18.0F, 16.29F)

                Dim boAddS As Boolean = False
                If sSurvEQ <> "" Then
                    If InStr(sSurvEQ, "P") > 0 Then boAddS = True
                    If InStr(sSurvEQ, "D") > 0 Then boAddS = True
                    If InStr(sSurvEQ, "M") > 0 Then boAddS = True
                    If InStr(sSurvEQ, "J") > 0 Then boAddS = True
                End If

                If Not boAddS Then .CrossOutBox(3.51F, 17.68F)
                If InStr(sSurvEQ, "P") <= 0 Then .CrossOutBox(5.0F, 17.68F)
                If InStr(sSurvEQ, "D") <= 0 Then .CrossOutBox(6.51F, 17.68F)
                If InStr(sSurvEQ, "M") <= 0 Then .CrossOutBox(8.0F, 17.68F)
                If InStr(sSurvEQ, "J") <= 0 Then .CrossOutBox(9.51F, 17.68F)

                Dim boAddJ As Boolean = False
                If sInflitaions <> "" Then
                    If InStr(sInflitaions, "L") > 0 Then boAddJ = True
                    If InStr(sInflitaions, "F") > 0 Then boAddJ = True
                    If InStr(sInflitaions, "U") > 0 Then boAddJ = True
                    If InStr(sInflitaions, "V") > 0 Then boAddJ = True
                    If InStr(sInflitaions, "J") > 0 Then boAddJ = True
                End If

                If Not boAddJ Then .CrossOutBox(12.0F, 17.68F)
                If InStr(sInflitaions, "L") <= 0 Then .CrossOutBox(13.5F, 17.68F)
                If InStr(sInflitaions, "F") <= 0 Then .CrossOutBox(15.01F, 17.68F)
                If InStr(sInflitaions, "U") <= 0 Then .CrossOutBox(16.5F, 17.68F)
                If InStr(sInflitaions, "V") <= 0 Then .CrossOutBox(18.01F, 17.68F)
                Dim boAddD As Boolean = False
                ' A count that is empty, "0" or "00" means no dinghies: the D box is crossed out,
                ' and capacity and colour are skipped. A count longer than two characters draws no
                ' count but still counts as dinghies being present.
                Dim iXYZ As Integer = Len(Trim(sDingyLightCov))
                Select Case iXYZ
                    Case 0
                        boAddD = True
                    Case 1
                        If sDingyLightCov <> "0" Then
                            .AddFullICAOATC_CharLabel("0", 3.5F, 19.12F)
                            .AddFullICAOATC_CharLabel(sDingyLightCov, 4, 19.12F)
                        Else
                            boAddD = True
                        End If
                    Case 2
                        If sDingyLightCov <> "00" Then
                            .AddFullICAOATC_CharLabel(Left(sDingyLightCov, 1), 3.5F, 19.12F)
                            .AddFullICAOATC_CharLabel(Right(sDingyLightCov, 1), 4, 19.12F)
                        Else
                            boAddD = True
                        End If
                End Select

                If boAddD Then .CrossOutBox(2.51F, 19.06F)

                If Not boAddD Then
                    Select Case Len(sDingyCap)
                        Case 0
                        Case 1
                            .AddFullICAOATC_CharLabel("0", 5.05F, 19.12F)
                            .AddFullICAOATC_CharLabel("0", 5.55F, 19.12F)
                            .AddFullICAOATC_CharLabel(sDingyCap, 6.05F, 19.12F)
                        Case 2
                            .AddFullICAOATC_CharLabel("0", 5.05F, 19.12F)
                            .AddFullICAOATC_CharLabel(Left(sDingyCap, 1), 5.55F, 19.12F)
                            .AddFullICAOATC_CharLabel(Right(sDingyCap, 1), 6.05F, 19.12F)
                        Case 3
                            .AddFullICAOATC_CharLabel(Left(sDingyCap, 1), 5.05F, 19.12F)
                            .AddFullICAOATC_CharLabel(Mid(sDingyCap, 2, 1), 5.55F, 19.12F)
                            .AddFullICAOATC_CharLabel(Right(sDingyCap, 1), 6.05F, 19.12F)
                    End Select
                End If

                ' The cover box stays open only when dinghies are present and the cover is "C".
                If Not (sDingyColor = "C" And boAddD = False) Then .CrossOutBox(7.0F, 19.04F)
                If Not boAddD Then
                    If Len(sDingyColo) > 0 Then
                        ' Colour, persons-on-board text and remarks are cut to 18, 68 and 61
                        ' characters to fit their lines.
                        .AddFullICAOATC_TextLabel(Left(sDingyColo, 18), 8.0F, 19.12F, 11, ceTe.DynamicPDF.Font.CourierBold, 11, ceTe.DynamicPDF.CmykColor.Black)
                    End If
                End If

                If Len(sAccoComp) > 0 Then
                    .AddFullICAOATC_TextLabel(Left(sAccoComp, 68), 3.5F, 20.12F, 11, ceTe.DynamicPDF.Font.CourierBold, 11, ceTe.DynamicPDF.CmykColor.Black)
                End If

                ' Remarks of "0", or empty remarks, cross out the remarks box instead.
                If Len(sRemarks) > 0 Then
                    If sRemarks <> "0" Then
                        .AddFullICAOATC_TextLabel(Left(sRemarks, 61), 3.5F, 21.12F, 11, ceTe.DynamicPDF.Font.CourierBold, 11, ceTe.DynamicPDF.CmykColor.Black)
                    Else
                        .CrossOutBox(2.5F, 21.05F)
                    End If
                Else
                    .CrossOutBox(2.5F, 21.05F)
                End If

                If Len(sPIC) > 0 Then
                    .AddFullICAOATC_TextLabel(sPIC, 3.5F, 22.12F, 11, ceTe.DynamicPDF.Font.CourierBold, 11, ceTe.DynamicPDF.CmykColor.Black)
                End If

                If g_sBookmark.Length > 0 Then
                    Dim sBookmark As String = "Full ATC"
                    If g_sFlightGroupBookmarkIndex <> "" Then sBookmark &= " (" & ArabicToRomanFlightRelevanceRef(g_sFlightGroupBookmarkIndex) & ")"
                    .AddBookmark(sBookmark, False)
                End If
            End With
        End With
    End Sub

    ''' <summary>
    ''' Each line of a multi-line area is placed 0.5 below the one before.
    ''' </summary>
    Private Function AddHalfLineHeight(ByVal positionY As Double) As Double
        Return positionY + 0.5
    End Function

#Region " Full ATC FAA form specific "

    ''' <summary>
    ''' Stamps row 0 onto the FAA form template named in My.Settings, taken from the application
    ''' base directory. It uses the ICAO form's row fields plus FAA equipment and PIC phone. Fields
    ''' that do not fit their box are replaced by a red error label.
    ''' </summary>
    Protected Sub CreateFullATCFormFAAPdfDoc()
        Dim oRow As DataRow = g_dtFlightsData.Rows(0)
        With oRow
            Dim sATCID As String = .Item("ATCID").ToString
            Dim sFlightRule As String = .Item("ATCRule").ToString
            Dim sFLightType As String = .Item("ATCType").ToString
            Dim sNumAircraft As String = .Item("ATCNum").ToString
            Dim sTOA As String = .Item("TOA").ToString
            Dim sWTC As String = .Item("ATCWake").ToString
            Dim sEquip As String = .Item("ATCEqui").ToString
            Dim sSSR As String = .Item("ATCSSR").ToString
            Dim sDepApt As String = .Item("ATCDep").ToString
            Dim sTime As String = .Item("ATCTime").ToString
            Dim sSpeed As String = .Item("ATCSpeed").ToString
            Dim sFlightLevel As String = .Item("ATCFL").ToString
            Dim sRoute As String = .Item("ATCRoute").ToString
            sRoute = Trim(sRoute)
            sRoute = Replace(sRoute, vbCr, "")
            sRoute = Replace(sRoute, vbLf, "")
            Dim sDestApt As String = .Item("ATCDest").ToString
            Dim sTimeEnRoute As String = .Item("ATCEET").ToString
            Dim sAlternate1 As String = .Item("ATCAlt1").ToString
            Dim sAlternate2 As String = .Item("ATCAlt2").ToString
            Dim sAdditInfo As String = .Item("ATCInfo").ToString
            Dim sEndur As String = .Item("ATCEndu").ToString
            Dim sPers As String = .Item("ATCPers").ToString
            Dim sSatComRadio As String = UCase(.Item("ATCRadi").ToString)
            Dim sSurvEQ As String = UCase(.Item("ATCSurv").ToString)
            Dim sInflitaions As String = UCase(.Item("ATCJack").ToString)
            Dim sDingyLightCov As String = .Item("ATCDing").ToString
            Dim sDingyCap As String = .Item("ATCCap").ToString
            Dim sDingyColor As String = UCase(.Item("ATCCover").ToString)
            Dim sDingyColo As String = (.Item("ATCColo").ToString)
            Dim sAccoComp As String = .Item("ATCAcco").ToString
            Dim sRemarks As String = Trim(.Item("ATCRem").ToString)
            Dim sPIC As String = .Item("ATCPIC").ToString
            Dim sATCFAAEquip As String = .Item("ATCFAAEquip").ToString
            Dim sPICPhone As String = .Item("ATCPICPhone").ToString

            With g_oFlightInfoDoc
                .AddPageFromExistingPDFFile(ProjectFileGetFullPath(My.Settings.FullFAAATCForm_PDF_FileName, ""), 1)

                '**************************************'
                '* Type of flight plan *'

                If Len(sFlightRule) > 0 Then
                    ' Rules V, Z and Y all tick the VFR box; any other rule ticks nothing.
                    Select Case UCase(sFlightRule)
                        Case "V", "Z", "Y"
                            .AddFullFAAATC_CheckMark("VFR")
                        Case "I"
                            .AddFullFAAATC_CheckMark("IFR")
                        Case "D"
                            .AddFullFAAATC_CheckMark("DVFR")
                    End Select
                End If

                If Len(sATCID) > 0 Then
                    .AddFullFAAATC_TextArea(sATCID, 2.7160494F, 3.633157F, 2.2F, 1.0F)
                End If

                ' Aircraft type is TOA, "/" and FAA equipment, for example "B738/L". Text longer
                ' than 22 characters draws the error label instead.
                Dim sACtype As String = ""
                If Len(sTOA) > 0 Then sACtype = sTOA & "/"
                If Len(sATCFAAEquip) > 0 Then sACtype &= sATCFAAEquip

                If Len(sACtype) > 0 Then
                    If Len(sACtype) <= 22 Then
                        .AddFullFAAATC_TextArea(sACtype, 5.3615522F, 3.633157F, 2.7F, 1.0F)
                    Else
                        .AddFullICAOATC_TextLabel("ERROR: Not room for text.", 5.3968253F, 3.633157F, 11.0F, ceTe.DynamicPDF.Font.HelveticaBold, 11, ceTe.DynamicPDF.CmykColor.Red)
                    End If
                End If

                If Len(sSpeed) > 0 Then
                    ' The speed loses a leading N and its leading zeros but keeps at least one
                    ' character: "N0450" becomes "450" and "N0000" becomes "0".
                    If Left(UCase(sSpeed), 1) = "N" Then sSpeed = Mid(sSpeed, 2)
                    While Left(UCase(sSpeed), 1) = "0" And Len(sSpeed) > 1
                        sSpeed = Mid(sSpeed, 2)
                    End While

                    .AddFullFAAATC_TextArea(sSpeed, 8.289242F, 3.633157F, 1.45F, 0.8F)
                End If

                If Len(sDepApt) > 0 Then
                    .AddFullFAAATC_TextArea(sDepApt, 10.1587305F, 3.633157F, 1.45F, 0.8F)
                End If

                If Len(sTime) > 0 Then
                    .AddFullFAAATC_TextArea(sTime, 13.897707F, 3.9506173F, 1.6F, 0.8F)
                End If

                If Len(sFlightLevel) > 0 Then
                    .AddFullFAAATC_TextArea(sFlightLevel, 17.777779F, 3.633157F, 1.75F, 0.8F)
                End If

                ' A route over 395 characters draws the error label instead.
                If Len(sRoute) <= 395 Then
                    .AddFullFAAATC_TextArea(sRoute, 1.1992946F, 5.0793653F, 18.5F, 2.7F)
                Else
                    .AddFullICAOATC_TextLabel("ERROR: Not room for text.", 8.0F, 9.3F, 11.0F, ceTe.DynamicPDF.Font.HelveticaBold, 11, ceTe.DynamicPDF.CmykColor.Red)
                End If

                If Len(sDestApt) > 0 Then
                    .AddFullFAAATC_TextArea(sDestApt, 1.3051146F, 8.253968F, 1.6F, 3.3F)
                End If

                ' A two-character time fills only the right box. A four-character time splits into
                ' two pairs, "0130" as "01" and "30". Other lengths are not drawn. Endurance below
                ' is handled the same way.
                Select Case Len(sTimeEnRoute)
                    Case 2
                        .AddFullFAAATC_TextArea(Right(sTimeEnRoute, 2), 6.984127F, 8.430335F, 1.0F, 1.35F)
                    Case 4
                        .AddFullFAAATC_TextArea(Left(sTimeEnRoute, 2), 5.4497356F, 8.430335F, 1.0F, 1.35F)
                        .AddFullFAAATC_TextArea(Right(sTimeEnRoute, 2), 6.984127F, 8.430335F, 1.0F, 1.35F)
                End Select

                Dim sAlternates As String = ""
                Dim boOKSoFar As Boolean = True

                ' The additional info, up to 144 characters, and the remarks share one box, joined
                ' by a line break. Remarks fit only when the info is at most 96 characters and
                ' both together at most 144. For example, 100 characters of info with 10 of
                ' remarks fails, and the whole box shows the error label.
                If Len(sAdditInfo) > 0 Then
                    If Len(sAdditInfo) <= 144 Then
                        sAlternates = sAdditInfo
                    Else
                        boOKSoFar = False
                    End If
                End If

                If Len(sRemarks) > 0 And boOKSoFar = True Then
                    If Len(sAdditInfo) <= 96 And Len(sAdditInfo & sRemarks) <= 144 Then
                        If Len(sAlternates) > 0 Then sAlternates &= vbCrLf
                        sAlternates &= sRemarks
                    Else
                        boOKSoFar = False
                    End If
                End If

                If Len(sAlternates) > 0 Then
                    If boOKSoFar = True Then
                        .AddFullFAAATC_TextArea(sAlternates, 8.465609F, 8.077601F, 11.25F, 1.6F)
                    Else
                        .AddFullICAOATC_TextLabel("ERROR: Not room for text.", 8.571428F, 8.077601F, 11.0F, ceTe.DynamicPDF.Font.HelveticaBold, 11, ceTe.DynamicPDF.CmykColor.Red)
                    End If
                End If

                Select Case Len(sEndur)
                    Case 2
                        .AddFullFAAATC_TextArea(Right(sEndur, 2), 2.910053F, 10.511464F, 1.0F, 1.35F)
                    Case 4
                        .AddFullFAAATC_TextArea(Left(sEndur, 2), 1.4638448F, 10.511464F, 1.0F, 1.35F)
                        .AddFullFAAATC_TextArea(Right(sEndur, 2), 2.910053F, 10.511464F, 1.0F, 1.35F)
                End Select

                Dim sColor As String = ""
                ' sColor holds the two alternates, joined by two spaces when both are present.
                If Len(sAlternate1) > 0 Then sColor = sAlternate1
                If Len(sAlternate2) > 0 Then
                    If Len(sColor) > 0 Then sColor &= "  "
                    sColor &= sAlternate2
                End If

                If Len(sColor) > 0 Then .AddFullFAAATC_TextArea(sColor, 4.5149913F, 10.123457F, 3.5F, 1.35F)

                Dim sRadioEqup As String = ""
                Dim bOKSoFar As Boolean = True
                ' PIC and phone are joined by a comma and must total at most 78 characters. Up to
                ' 39 characters go on one line; longer text splits after character 39 onto a
                ' second half-height line, so 50 characters become 39 and 11. Text over the limit
                ' is left out without an error label.
                If Len(sPIC) > 0 Then
                    If Len(sPIC) <= 78 Then
                        sRadioEqup = sPIC
                    Else
                        bOKSoFar = False
                    End If
                End If

                If Len(sPICPhone) > 0 And bOKSoFar = True Then
                    If Len(sRadioEqup & "," & sPICPhone) <= 78 Then
                        sRadioEqup &= "," & sPICPhone
                    Else
                        bOKSoFar = False
                    End If
                End If

                If Len(sRadioEqup) > 0 Then
                    If bOKSoFar = True Then
                        If Len(sRadioEqup) <= 78 Then
                            If Len(sRadioEqup) <= 39 Then
                                .AddFullFAAATC_TextArea(sRadioEqup, 8.500882F, 10.05291F, 9.25F, 1.0F)
                            Else
                                .AddFullFAAATC_TextArea(Left(sRadioEqup, 39), 8.500882F, 10.05291F, 9.25F, 0.5F)
                                .AddFullFAAATC_TextArea(Mid(sRadioEqup, 40), 8.500882F, 10.440917F, 9.25F, 0.5F)
                            End If
                        End If
                    End If
                End If

                If Len(sPers) > 0 Then .AddFullFAAATC_TextArea(sPers, 17.883598F, 10.405643F, 1.65F, 1.15F)

                If Len(sAccoComp) > 0 Then .AddFullFAAATC_TextArea(sAccoComp, 1.1992946F, 12.204585F, 4.25F, 1.4F)

                If g_sBookmark.Length > 0 Then
                    Dim sBookmark As String = "Full ATC FAA Form"
                    If g_sFlightGroupBookmarkIndex <> "" Then sBookmark &= " (" & ArabicToRomanFlightRelevanceRef(g_sFlightGroupBookmarkIndex) & ")"
                    .AddBookmark(sBookmark, False)
                End If
            End With
        End With
    End Sub

#End Region

    ''' <summary>
    ''' Builds a one-row table with ID 1, an empty FlightLogID and the columns the ATC methods read.
    ''' Every key read here must be in the hashtable, since a missing key gives Nothing and ToString
    ''' throws. Any previous table is replaced, and AcceptChanges leaves the row Unchanged.
    ''' </summary>
    Public Sub AdHocFlt_CreateDataTableRecord_ATC(ByVal htAllParams As Hashtable)
        g_dtFlightsData = New DataTable
        With g_dtFlightsData
            Dim oDataRow As DataRow = .NewRow
            Dim col As DataColumn

            'ID
            col = New DataColumn("ID", GetType(Integer))
            .Columns.Add(col)
            ' Index 0 is the ID column because that column is added first.
            oDataRow(0) = 1

            'FlightLogID
            col = New DataColumn("FlightLogID", GetType(System.String))
            .Columns.Add(col)
            oDataRow("FlightLogID") = ""

            'PPSName
            col = New DataColumn("PPSName", GetType(System.String))
            .Columns.Add(col)
            oDataRow("PPSName") = htAllParams("sPPSName").ToString

            'DepApt
            col = New DataColumn("DepApt", GetType(System.String))
            .Columns.Add(col)
            oDataRow("DepApt") = htAllParams("sDepAPT").ToString

            'DestApt
            col = New DataColumn("DestApt", GetType(System.String))
            .Columns.Add(col)
            oDataRow("DestApt") = htAllParams("sDestAPT").ToString

            'SchTimeDep
            col = New DataColumn("SchTimeDep", GetType(System.String))
            .Columns.Add(col)
            oDataRow("SchTimeDep") = htAllParams("sSTD").ToString

            'CurAlternApt
            col = New DataColumn("CurAlternApt", GetType(System.String))
            .Columns.Add(col)
            oDataRow("CurAlternApt") = ""

            'CurFIR
            col = New DataColumn("CurFIR", GetType(System.String))
            .Columns.Add(col)
            oDataRow("CurFIR") = ""

            'CurAdeqApt
            col = New DataColumn("CurAdeqApt", GetType(System.String))
            .Columns.Add(col)
            oDataRow("CurAdeqApt") = ""

            'Crew
            col = New DataColumn("Crew", GetType(System.String))
            .Columns.Add(col)
            oDataRow("Crew") = ""

            'MinFL
            col = New DataColumn("MinFL", GetType(System.String))
            .Columns.Add(col)
            oDataRow("MinFL") = ""

            'MaxFL
            col = New DataColumn("MaxFL", GetType(System.String))
            .Columns.Add(col)
            oDataRow("MaxFL") = ""

            'TOA
            col = New DataColumn("TOA", GetType(System.String))
            .Columns.Add(col)
            oDataRow("TOA") = htAllParams("sTOA").ToString

            'ATCID
            col = New DataColumn("ATCID", GetType(System.String))
            .Columns.Add(col)
            oDataRow("ATCID") = htAllParams("sATCID").ToString

            'ATCRule
            col = New DataColumn("ATCRule", GetType(System.String))
            .Columns.Add(col)
            oDataRow("ATCRule") = htAllParams("sATCRule").ToString

            'ATCType
            col = New DataColumn("ATCType", GetType(System.String))
            .Columns.Add(col)
            oDataRow("ATCType") = htAllParams("sATCType").ToString

            'ATCNum
            col = New DataColumn("ATCNum", GetType(System.String))
            .Columns.Add(col)
            oDataRow("ATCNum") = htAllParams("sATCNum").ToString

            'ATCWake
            col = New DataColumn("ATCWake", GetType(System.String))
            .Columns.Add(col)
            oDataRow("ATCWake") = htAllParams("sATCWake").ToString

            'ATCEqui
            col = New DataColumn("ATCEqui", GetType(System.String))
            .Columns.Add(col)
            oDataRow("ATCEqui") = htAllParams("sATCEqui").ToString

            'ATCSSR
            col = New DataColumn("ATCSSR", GetType(System.String))
            .Columns.Add(col)
            oDataRow("ATCSSR") = htAllParams("sATCSSR").ToString

            'ATCDep
            col = New DataColumn("ATCDep", GetType(System.String))
            .Columns.Add(col)
            oDataRow("ATCDep") = htAllParams("sATCDep").ToString

            'ATCTime
            col = New DataColumn("ATCTime", GetType(System.String))
            .Columns.Add(col)
            oDataRow("ATCTime") = htAllParams("sATCTime").ToString

            'ATCSpeed
            col = New DataColumn("ATCSpeed", GetType(System.String))
            .Columns.Add(col)
            oDataRow("ATCSpeed") = htAllParams("sATCSpeed").ToString

            'ATCFL
            col = New DataColumn("ATCFL", GetType(System.String))
            .Columns.Add(col)
            oDataRow("ATCFL") = htAllParams("sATCFL").ToString

            'ATCRoute
            col = New DataColumn("ATCRoute", GetType(System.String))
            .Columns.Add(col)
            oDataRow("ATCRoute") = htAllParams("sATCRoute").ToString

            'ATCDest
            col = New DataColumn("ATCDest", GetType(System.String))
            .Columns.Add(col)
            oDataRow("ATCDest") = htAllParams("sATCDest").ToString

            'ATCEET
            col = New DataColumn("ATCEET", GetType(System.String))
            .Columns.Add(col)
            oDataRow("ATCEET") = htAllParams("sATCEET").ToString

            'ATCAlt1
            col = New DataColumn("ATCAlt1", GetType(System.String))
            .Columns.Add(col)
            oDataRow("ATCAlt1") = htAllParams("sATCAlt1").ToString

            'ATCAlt2
            col = New DataColumn("ATCAlt2", GetType(System.String))
            .Columns.Add(col)
            oDataRow("ATCAlt2") = htAllParams("sATCAlt2").ToString

            'ATCInfo
            col = New DataColumn("ATCInfo", GetType(System.String))
            .Columns.Add(col)
            oDataRow("ATCInfo") = htAllParams("sATCInfo").ToString

            'ATCEndu
            col = New DataColumn("ATCEndu", GetType(System.String))
            .Columns.Add(col)
            oDataRow("ATCEndu") = htAllParams("sATCEndu").ToString

            'ATCPers
            col = New DataColumn("ATCPers", GetType(System.String))
            .Columns.Add(col)
            oDataRow("ATCPers") = htAllParams("sATCPers").ToString

            'ATCRadi
            col = New DataColumn("ATCRadi", GetType(System.String))
            .Columns.Add(col)
            oDataRow("ATCRadi") = htAllParams("sATCRadi").ToString

            'ATCSurv
            col = New DataColumn("ATCSurv", GetType(System.String))
            .Columns.Add(col)
            oDataRow("ATCSurv") = htAllParams("sATCSurv").ToString

            'ATCJack
            col = New DataColumn("ATCJack", GetType(System.String))
            .Columns.Add(col)
            oDataRow("ATCJack") = htAllParams("sATCJack").ToString

            'ATCDing
            col = New DataColumn("ATCDing", GetType(System.String))
            .Columns.Add(col)
            oDataRow("ATCDing") = htAllParams("sATCDing").ToString

            'ATCCap
            col = New DataColumn("ATCCap", GetType(System.String))
            .Columns.Add(col)
            oDataRow("ATCCap") = htAllParams("sATCCap").ToString

            'ATCCover
            col = New DataColumn("ATCCover", GetType(System.String))
            .Columns.Add(col)
            oDataRow("ATCCover") = htAllParams("sATCCover").ToString

            'ATCColo
            col = New DataColumn("ATCColo", GetType(System.String))
            .Columns.Add(col)
            oDataRow("ATCColo") = htAllParams("sATCColo").ToString

            'ATCAcco
            col = New DataColumn("ATCAcco", GetType(System.String))
            .Columns.Add(col)
            oDataRow("ATCAcco") = htAllParams("sATCAcco").ToString

            'ATCRem
            col = New DataColumn("ATCRem", GetType(System.String))
            .Columns.Add(col)
            oDataRow("ATCRem") = htAllParams("sATCRem").ToString

            'ATCPIC
            col = New DataColumn("ATCPIC", GetType(System.String))
            .Columns.Add(col)
            oDataRow("ATCPIC") = htAllParams("sATCPIC").ToString

            'PdfTemplate
            col = New DataColumn("PDFTemplate", GetType(System.String))
            .Columns.Add(col)
            oDataRow("PDFTemplate") = htAllParams("sPdfTemplate").ToString

            'PdfTemplateFolder
            col = New DataColumn("PDFTemplateFolder", GetType(System.String))
            .Columns.Add(col)
            oDataRow("PDFTemplateFolder") = htAllParams("sPdfTemplateFolder").ToString

            .Rows.Add(oDataRow)
            .AcceptChanges()
        End With
    End Sub

#End Region

#Region " IDisposable "

    ''' <summary>
    ''' Disposes the NOTAM DataSet and the two DataTables when called from Dispose. The
    ''' null-conditional calls cover a g_dtFlightsData that was never filled.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            g_dsAllIncludedNOTAMs?.Dispose()
            dtable?.Dispose()
            g_dtFlightsData?.Dispose()
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
