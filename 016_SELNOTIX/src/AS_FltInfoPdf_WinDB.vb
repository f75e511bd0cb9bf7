''' <summary>
''' Builds flight-information PDF documents on top of AS_FltInfoPdf, with each constructor overload
''' choosing the starting item type (Log, WX, NOTAMs or ATC Full) and the source of the flight data,
''' and the ATC Short overload passing its arguments to ConstructShortATC. Constructors for stored
''' flights take a flight ID and an optional mission ID, and all of them except the seven-string one
''' call GetDataNeeded before CreateItemType(False, False). The two ad-hoc constructors take
''' airports, FIRs and flight levels directly, build a one-row g_dtFlightsData table through
''' AdHocFlt_CreateDataTableRecord, and then call CreateItemType(True, False). Every inline path
''' fills the inherited g_ fields before CreateItemType runs, and AddImage is routed to
''' AddImageFromDB.
''' </summary>
Public Class AS_FltInfoPdf_WinDB
    Inherits AS_FltInfoPdf

    'Constructors
    'Used for Flight Log WX import or ACC Pack import (appended from MCM)
    Public Sub New(sPPSName As String, _
                   sFltName As String, _
                   sSTD As String, _
                   sFltIDInt As String, _
                   sMissionID As String, _
                   sDummyParam As String, _
                   sDummyParam2 As String) ' dummy param used to identify when this constuctor is invoked

        ' Each instance gets its own AS_PdfDoc before any other field is assigned.
        g_oFlightInfoDoc = New AS_PdfDoc()

        g_sFlightLogID = sFltName
        g_enCBInfType = ItemTypes.Log 'will be changed to correct type later in this subroutine
        g_sFlightIDInts = sFltIDInt

        g_sPPSName = sPPSName

        g_sSTD = sSTD

        ' An empty mission ID turns missions off and leaves g_sMissionIDInt untouched; for example
        ' sMissionID = "" gives g_boUseMissions = False, while "42" gives True and stores "42".
        If sMissionID <> "" Then
            g_boUseMissions = True
            g_sMissionIDInt = sMissionID
        Else
            g_boUseMissions = False
        End If

        ' Unlike the WX, NOTAMs and ATC Full overloads, this one calls neither GetDataNeeded nor
        ' AdHocFlt_CreateDataTableRecord before CreateItemType. sDummyParam and sDummyParam2 are
        ' not read; with them the overload takes seven strings, so the compiler can tell it apart
        ' from the six-string WX overload.
        CreateItemType(False, False)
    End Sub

    'Used for WX FLT Log import
    Public Sub New(sPPSName As String, _
                   sFltName As String, _
                   sSTD As String, _
                   sFltIDInt As String, _
                   sMissionID As String, _
                   sDummyParam As String) 'dummy param used to identify when this constuctor is invoked

        g_oFlightInfoDoc = New AS_PdfDoc()

        g_sFlightLogID = sFltName
        ' Same sequence as the seven-string constructor, but it starts from ItemTypes.WX and loads
        ' data through GetDataNeeded.
        g_enCBInfType = ItemTypes.WX 'will be changed to correct type later in this subroutine
        g_sFlightIDInts = sFltIDInt

        g_sPPSName = sPPSName

        g_sSTD = sSTD

        If sMissionID <> "" Then
            g_boUseMissions = True
            g_sMissionIDInt = sMissionID
        Else
            g_boUseMissions = False
        End If

        ' GetDataNeeded is called only after the log ID, flight ID, PPS name, STD and mission
        ' fields are assigned, so anything it reads from them holds this flight's values.
        GetDataNeeded()

        CreateItemType(False, False)
    End Sub

    ''' <summary>
    ''' Ad-hoc WX overload that takes route data directly instead of IDs. sEXOPSAltAptIACOs and
    ''' sAdeqAptICAOs default to "####", and that text is what lands in the EXOPSAltApts and
    ''' CurAdeqApt columns when a caller omits them.
    ''' </summary>
    Public Sub New(sPPSName As String, _
                   sFltName As String, _
                   sDepAPT As String, _
                   sSTD As String, _
                   sDestAPT As String, _
                   sAlternAptICAOs As String, _
                   sFIRICAOs As String, _
                   sMinFL As String, _
                   sMaxFL As String, _
                   Optional sEXOPSAltAptIACOs As String = "####", _
                   Optional sAdeqAptICAOs As String = "####")

        g_oFlightInfoDoc = New AS_PdfDoc()

        ' Marks the instance as ad-hoc. g_sFlightIDInts and g_sMissionIDInt are not assigned on
        ' this path, and missions are forced off below.
        Me.AdHocFlight = True

        g_sFlightLogID = sFltName
        g_enCBInfType = ItemTypes.WX 'will be changed to correct type later in this subroutine
        g_sPPSName = sPPSName

        g_sSTD = sSTD

        g_boUseMissions = False

        ' This call must come after g_sFlightLogID, g_sPPSName and g_sSTD are set, because
        ' AdHocFlt_CreateDataTableRecord copies those fields into the FlightLogID, PPSName and
        ' SchTimeDep columns. On this path the table it builds takes the place of the
        ' GetDataNeeded call.
        AdHocFlt_CreateDataTableRecord(sDepAPT, sDestAPT, sAlternAptICAOs, sFIRICAOs, sMinFL, sMaxFL, sEXOPSAltAptIACOs, sAdeqAptICAOs)

        ' The first argument is True only in the two ad-hoc constructors, which are also the only
        ' ones that set AdHocFlight.
        CreateItemType(True, False)
    End Sub

    'Used for NOTAMS import
    Public Sub New(sPPSName As String, _
                   sFltName As String, _
                   sSTD As String, _
                   sFltIDInt As String, _
                   boHideFIRNOTAMs As Boolean, _
                   boHalfSizePgs As Boolean, _
                   sMissionID As String)

        g_oFlightInfoDoc = New AS_PdfDoc()

        g_sFlightLogID = sFltName
        g_enCBInfType = ItemTypes.NOTAMs 'will be changed to correct type later in this subroutine
        g_sFlightIDInts = sFltIDInt

        g_sPPSName = sPPSName

        g_sSTD = sSTD

        ' Both If blocks copy the flag as given; for example boHideFIRNOTAMs = True sets
        ' g_boHideFIRNOTAMs = True, and boHalfSizePgs drives g_boDocumentPagesHalfSized the same
        ' way.
        If boHideFIRNOTAMs Then
            g_boHideFIRNOTAMs = True
        Else
            g_boHideFIRNOTAMs = False
        End If

        If boHalfSizePgs Then
            g_boDocumentPagesHalfSized = True
        Else
            g_boDocumentPagesHalfSized = False
        End If

        g_boLinksToExcludedNOTAMs = False 'Not in use now; can make it variable in future if needed

        If sMissionID <> "" Then
            g_boUseMissions = True
            g_sMissionIDInt = sMissionID
        Else
            g_boUseMissions = False
        End If

        ' As in the WX and ATC Full paths, data loading happens only after the NOTAM display flags
        ' and mission fields are in place.
        GetDataNeeded()

        CreateItemType(False, False)
    End Sub

    ''' <summary>
    ''' Ad-hoc NOTAMs overload that pairs the display flags of the stored-flight NOTAMs overload
    ''' with the table-building path of the ad-hoc WX overload. The two Boolean parameters after
    ''' sMaxFL are what separate its signature from the ad-hoc WX one.
    ''' </summary>
    Public Sub New(sPPSName As String, _
                   sFltName As String, _
                   sDepAPT As String, _
                   sSTD As String, _
                   sDestAPT As String, _
                   sAlternAptICAOs As String, _
                   sFIRICAOs As String, _
                   sMinFL As String, _
                   sMaxFL As String, _
                   boHideFIRNOTAMs As Boolean, _
                   boHalfSizePgs As Boolean, _
                   Optional sEXOPSAltAptIACOs As String = "####", _
                   Optional sAdeqAptICAOs As String = "####")

        g_oFlightInfoDoc = New AS_PdfDoc()

        Me.AdHocFlight = True

        g_sFlightLogID = sFltName
        g_enCBInfType = ItemTypes.NOTAMs 'will be changed to correct type later in this subroutine
        g_sPPSName = sPPSName

        g_sSTD = sSTD

        If boHideFIRNOTAMs Then
            g_boHideFIRNOTAMs = True
        Else
            g_boHideFIRNOTAMs = False
        End If

        If boHalfSizePgs Then
            g_boDocumentPagesHalfSized = True
        Else
            g_boDocumentPagesHalfSized = False
        End If

        g_boLinksToExcludedNOTAMs = False 'Not in use now; can make it variable in future if needed

        g_boUseMissions = False

        ' Same ordering rule as the ad-hoc WX path: the log ID, PPS name and STD fields must
        ' already hold this flight's values before the row is built.
        AdHocFlt_CreateDataTableRecord(sDepAPT, sDestAPT, sAlternAptICAOs, sFIRICAOs, sMinFL, sMaxFL, sEXOPSAltAptIACOs, sAdeqAptICAOs)

        CreateItemType(True, False)
    End Sub

    'Used for ATC Short import
    Public Sub New(sPPSName As String, _
                   sFltName As String, _
                   sSTD As String, _
                   sFltIDInt As String, _
                   sMissionID As String, _
                   boUseCompanyICAOFlightLogPrefix As Boolean, _
                   sDummyParam2 As String, _
                   sDummyParam3 As String) ' dummy param used to identify when this constuctor is invoked

        ' No field is set here before ConstructShortATC runs. Only this overload passes
        ' boUseCompanyICAOFlightLogPrefix on, and sDummyParam2 and sDummyParam3 are not forwarded;
        ' with the Boolean in sixth place this signature takes eight parameters and cannot match
        ' the seven-string Log overload.
        ConstructShortATC(sPPSName, _
                          sFltName, _
                          sSTD, _
                          sFltIDInt, _
                          sMissionID, _
                          boUseCompanyICAOFlightLogPrefix)
    End Sub

    'Used for ATC Full import
    Public Sub New(sPPSName As String, _
                   sFltName As String, _
                   sSTD As String, _
                   sFltIDInt As String, _
                   sMissionID As String)

        g_oFlightInfoDoc = New AS_PdfDoc()

        g_sFlightLogID = sFltName
        ' The five-string signature is the shortest overload, and its steps match the WX
        ' constructor except for the starting type.
        g_enCBInfType = ItemTypes.ATCFull 'will be changed to correct type later in this subroutine
        g_sFlightIDInts = sFltIDInt

        g_sPPSName = sPPSName

        g_sSTD = sSTD

        If sMissionID <> "" Then
            g_boUseMissions = True
            g_sMissionIDInt = sMissionID
        Else
            g_boUseMissions = False
        End If

        GetDataNeeded()

        CreateItemType(False, False)
    End Sub

    ''' <summary>
    ''' Builds the single-row flight table used by the ad-hoc constructors: 43 columns, all typed
    ''' String except the Integer ID. Each value is written by ordinal right after its column is
    ''' added, so every numeric index must match the order of the Columns.Add calls, and inserting a
    ''' column would shift every later index. Parameters arrive in a different order from the
    ''' columns; sAdeqAptICAOs goes to index 8, while sEXOPSAltAptICAOs goes last, to index 42.
    ''' </summary>
    Public Sub AdHocFlt_CreateDataTableRecord(sDepAPT As String, _
                                           sDestAPT As String, _
                                           sAlternAptICAOs As String, _
                                           sFIRICAOs As String, _
                                           sMinFL As String, _
                                           sMaxFL As String, _
                                           sEXOPSAltAptICAOs As String, _
                                           sAdeqAptICAOs As String)

        ' Any table left by an earlier call is replaced rather than appended to, so
        ' g_dtFlightsData holds exactly one row when this method returns.
        g_dtFlightsData = New DataTable

        With g_dtFlightsData

            ' New row
            Dim oDataRow As DataRow = .NewRow()

            ' Add columns
            Dim colId As DataColumn = New DataColumn("ID", GetType(Integer))
            .Columns.Add(colId)
            ' ID is fixed at 1, as the row is the only one in the table.
            oDataRow(0) = 1

            Dim colFlightLogID As DataColumn = New DataColumn("FlightLogID", Type.GetType("System.String"))
            .Columns.Add(colFlightLogID)
            ' FlightLogID, PPSName and, further down, SchTimeDep are filled from fields the
            ' constructor set, not from parameters.
            oDataRow(1) = g_sFlightLogID

            Dim colPPSName As DataColumn = New DataColumn("PPSName", Type.GetType("System.String"))
            .Columns.Add(colPPSName)
            oDataRow(2) = g_sPPSName

            Dim colDepApt As DataColumn = New DataColumn("DepApt", Type.GetType("System.String"))
            .Columns.Add(colDepApt)
            oDataRow(3) = sDepAPT

            Dim colDestApt As DataColumn = New DataColumn("DestApt", Type.GetType("System.String"))
            .Columns.Add(colDestApt)
            oDataRow(4) = sDestAPT

            Dim colSchTimeDep As DataColumn = New DataColumn("SchTimeDep", Type.GetType("System.String"))
            .Columns.Add(colSchTimeDep)
            oDataRow(5) = g_sSTD

            Dim colCurAlternApt As DataColumn = New DataColumn("CurAlternApt", Type.GetType("System.String"))
            .Columns.Add(colCurAlternApt)
            oDataRow(6) = sAlternAptICAOs

            Dim colCurFIR As DataColumn = New DataColumn("CurFIR", Type.GetType("System.String"))
            .Columns.Add(colCurFIR)
            oDataRow(7) = sFIRICAOs

            Dim colCurAdeqApt As DataColumn = New DataColumn("CurAdeqApt", Type.GetType("System.String"))
            .Columns.Add(colCurAdeqApt)
            oDataRow(8) = sAdeqAptICAOs

            Dim colCrew As DataColumn = New DataColumn("Crew", Type.GetType("System.String"))
            .Columns.Add(colCrew)
            ' Crew, TOA and every ATC column from ATCID to ATCPIC receive empty strings instead of
            ' being left as DBNull.
            oDataRow(9) = ""

            Dim colMinFL As DataColumn = New DataColumn("MinFL", Type.GetType("System.String"))
            .Columns.Add(colMinFL)
            ' Flight levels are stored as the strings passed in; sMinFL and sMaxFL are not checked
            ' as numbers.
            oDataRow(10) = sMinFL

            Dim colMaxFL As DataColumn = New DataColumn("MaxFL", Type.GetType("System.String"))
            .Columns.Add(colMaxFL)
            oDataRow(11) = sMaxFL

            Dim colTOA As DataColumn = New DataColumn("TOA", Type.GetType("System.String"))
            .Columns.Add(colTOA)
            oDataRow(12) = ""

            Dim colATCID As DataColumn = New DataColumn("ATCID", Type.GetType("System.String"))
            .Columns.Add(colATCID)
            oDataRow(13) = ""

            Dim colATCRule As DataColumn = New DataColumn("ATCRule", Type.GetType("System.String"))
            .Columns.Add(colATCRule)
            oDataRow(14) = ""

            Dim colATCType As DataColumn = New DataColumn("ATCType", Type.GetType("System.String"))
            .Columns.Add(colATCType)
            oDataRow(15) = ""

            Dim colATCNum As DataColumn = New DataColumn("ATCNum", Type.GetType("System.String"))
            .Columns.Add(colATCNum)
            oDataRow(16) = ""

            Dim colATCWake As DataColumn = New DataColumn("ATCWake", Type.GetType("System.String"))
            .Columns.Add(colATCWake)
            oDataRow(17) = ""

            Dim colATCEqui As DataColumn = New DataColumn("ATCEqui", Type.GetType("System.String"))
            .Columns.Add(colATCEqui)
            oDataRow(18) = ""

            Dim colATCSSR As DataColumn = New DataColumn("ATCSSR", Type.GetType("System.String"))
            .Columns.Add(colATCSSR)
            oDataRow(19) = ""

            Dim colATCDep As DataColumn = New DataColumn("ATCDep", Type.GetType("System.String"))
            .Columns.Add(colATCDep)
            oDataRow(20) = ""

            Dim colATCTime As DataColumn = New DataColumn("ATCTime", Type.GetType("System.String"))
            .Columns.Add(colATCTime)
            oDataRow(21) = ""

            Dim colATCSpeed As DataColumn = New DataColumn("ATCSpeed", Type.GetType("System.String"))
            .Columns.Add(colATCSpeed)
            oDataRow(22) = ""

            Dim colATCFL As DataColumn = New DataColumn("ATCFL", Type.GetType("System.String"))
            .Columns.Add(colATCFL)
            oDataRow(23) = ""

            Dim colATCRoute As DataColumn = New DataColumn("ATCRoute", Type.GetType("System.String"))
            .Columns.Add(colATCRoute)
            oDataRow(24) = ""

            Dim colATCDest As DataColumn = New DataColumn("ATCDest", Type.GetType("System.String"))
            .Columns.Add(colATCDest)
            oDataRow(25) = ""

            Dim colATCEET As DataColumn = New DataColumn("ATCEET", Type.GetType("System.String"))
            .Columns.Add(colATCEET)
            oDataRow(26) = ""

            Dim colATCAlt1 As DataColumn = New DataColumn("ATCAlt1", Type.GetType("System.String"))
            .Columns.Add(colATCAlt1)
            oDataRow(27) = ""

            Dim colATCAlt2 As DataColumn = New DataColumn("ATCAlt2", Type.GetType("System.String"))
            .Columns.Add(colATCAlt2)
            oDataRow(28) = ""

            Dim colATCInfo As DataColumn = New DataColumn("ATCInfo", Type.GetType("System.String"))
            .Columns.Add(colATCInfo)
            oDataRow(29) = ""

            Dim colATCEndu As DataColumn = New DataColumn("ATCEndu", Type.GetType("System.String"))
            .Columns.Add(colATCEndu)
            oDataRow(30) = ""

            Dim colATCPers As DataColumn = New DataColumn("ATCPers", Type.GetType("System.String"))
            .Columns.Add(colATCPers)
            oDataRow(31) = ""

            Dim colATCRadi As DataColumn = New DataColumn("ATCRadi", Type.GetType("System.String"))
            .Columns.Add(colATCRadi)
            oDataRow(32) = ""

            Dim colATCSurv As DataColumn = New DataColumn("ATCSurv", Type.GetType("System.String"))
            .Columns.Add(colATCSurv)
            oDataRow(33) = ""

            Dim colATCJack As DataColumn = New DataColumn("ATCJack", Type.GetType("System.String"))
            .Columns.Add(colATCJack)
            oDataRow(34) = ""

            Dim colATCDing As DataColumn = New DataColumn("ATCDing", Type.GetType("System.String"))
            .Columns.Add(colATCDing)
            oDataRow(35) = ""

            Dim colATCCap As DataColumn = New DataColumn("ATCCap", Type.GetType("System.String"))
            .Columns.Add(colATCCap)
            oDataRow(36) = ""

            Dim colATCCover As DataColumn = New DataColumn("ATCCover", Type.GetType("System.String"))
            .Columns.Add(colATCCover)
            oDataRow(37) = ""

            Dim colATCColo As DataColumn = New DataColumn("ATCColo", Type.GetType("System.String"))
            .Columns.Add(colATCColo)
            oDataRow(38) = ""

            Dim colATCAcco As DataColumn = New DataColumn("ATCAcco", Type.GetType("System.String"))
            .Columns.Add(colATCAcco)
            oDataRow(39) = ""

            Dim colATCRem As DataColumn = New DataColumn("ATCRem", Type.GetType("System.String"))
            .Columns.Add(colATCRem)
            oDataRow(40) = ""

            Dim colATCPIC As DataColumn = New DataColumn("ATCPIC", Type.GetType("System.String"))
            .Columns.Add(colATCPIC)
            oDataRow(41) = ""

            Dim colEXOPSAltApts As DataColumn = New DataColumn("EXOPSAltApts", Type.GetType("System.String"))
            .Columns.Add(colEXOPSAltApts)
            ' EXOPSAltApts is the last column, even though its parameter comes before
            ' sAdeqAptICAOs in the signature; both hold "####" when the constructors' optional
            ' defaults are used.
            oDataRow(42) = sEXOPSAltAptICAOs

            ' Add the row.
            .Rows.Add(oDataRow)

            ' AcceptChanges commits the added row so its RowState becomes Unchanged rather than
            ' Added, and a later GetChanges therefore reports no pending insert.
            .AcceptChanges()
        End With
    End Sub

    ''' <summary>
    ''' The base class's AddImage step is served by AddImageFromDB for this class.
    ''' </summary>
    Protected Overrides Sub AddImage()
        AddImageFromDB()
    End Sub
End Class
