' Models one planned flight: its departure and destination airports, three lists of extra
' airports, flight-level limits, FIRs, ATC values and scheduled departure time. It also holds
' shared helpers that fetch flight logs and slot and filed flight-plan data through stored
' procedures. A flight is built either from a flight ID, which the first constructor resolves
' through GetAnyNumberOfFlightLogs, or from values the caller already holds. Both constructors
' pass packed four-character ICAO strings to the three GetAny...Apts methods, which create Airport
' objects and fill the airport lists. The filed flight-plan helper runs each message through
' RemoveAnyExtraLnBreaksEtc before joining them, while the remaining members expose stored fields
' or build fixed search-note text.
Namespace FlightPlanning
Public Class Flight

    ''' <summary>
    ''' These public fields also back the read-only airport properties. The shown code only ever
    ''' appends to the three lists, so anything a caller adds here shows up in those properties.
    ''' </summary>
    Public c_oDeptApt As Airport
    Public c_oDestApt As Airport
    Public c_oAlternateApts As New Airports
    Public c_oEXOPSAltApts As New Airports
    Public c_oAdequateApts As New Airports

#Region "private properties"
    ''' <summary>
    ''' Stays 0 unless the ID constructor finds exactly one flight log or the FlightIDInt setter is
    ''' used.
    ''' </summary>
    Private c_iFlightIDInt As Integer
    Private c_sFlightLogID As String
    Private _sPPSName As String
    Private _sSTD As String
    ''' <summary>
    ''' Kept as the string the caller or the flight-log row supplied; nothing in this class parses
    ''' it.
    ''' </summary>
    Private c_sSTD As String
    Private c_sMinFL As String
    Private c_sMaxFL As String
    Private c_sFIRs As String
    ''' <summary>
    ''' ATCEET and ATCFL are only filled by the ID constructor and stay Nothing when the second
    ''' constructor is used.
    ''' </summary>
    Private c_sATCEET As String
    Private c_sATCFL As String
    Private c_sbNOTAMs As New System.Text.StringBuilder
    Private c_boWXBriefing As Object
    Private c_boFlightNOTAMsLoaded As Boolean
    ''' <summary>
    ''' Within this class it only decides whether NOTAMSearchNote includes the FIR flight-level
    ''' sentence.
    ''' </summary>
    Private c_boHideFIRNOTAMs As Boolean = False
    Private c_sLogText As String
#End Region

    ''' <summary>
    ''' Codes are kept in the same order as the matching Airport objects; adequate airports get no
    ''' such companion list.
    ''' </summary>
    Private c_salAlternateAptICAOs As New ArrayList
    Private c_alsEXOPSAltAptICAOs As New ArrayList

    ''' <summary>
    ''' Loads the flight log for one ID and fills the flight from its row. If the query returns zero
    ''' rows or more than one, nothing is set: the airports stay Nothing and FlightIDInt stays 0, so
    ''' callers must check for that. Each column is read with CStr, so a DBNull in any of them
    ''' raises an exception.
    ''' </summary>
    Public Sub New(iFlightIDInt As Integer, Optional boHideFIRNOTAMs As Boolean = False, Optional boDontLoadRwyList_param As Boolean = False, Optional boDontLoadCountry_param As Boolean = False)

        'get flight log data
        Dim _dt As DataTable
        _dt = GetAnyNumberOfFlightLogs(CStr(iFlightIDInt))
        If _dt.Rows.Count = 1 Then
            Dim dr As DataRow = _dt.Rows(0)
            ' The runway and country flags reach only these two airports; the three list loaders
            ' below run with their own defaults, which load both.
            c_oDeptApt = New Airport(CStr(dr.Item("DepApt")), boDontLoadRwyList_param, boDontLoadCountry_param)
            c_oDestApt = New Airport(CStr(dr.Item("DestApt")), boDontLoadRwyList_param, boDontLoadCountry_param)
            ' Holds codes packed four characters each, or a value starting with ####, which the
            ' loader treats as no airports.
            Dim sAlternateAptICAOs As String = CStr(dr.Item("CurAlternApt"))
            GetAnyAlternateApts(sAlternateAptICAOs)
            Dim sEXOPSAltAptICAOs As String = CStr(dr.Item("EXOPSAltApts"))
            GetAnyEXOPSAltApts(sEXOPSAltAptICAOs)
            Dim sAdequateAptICAOs As String = CStr(dr.Item("CurAdeqApt"))
            GetAnyAdequateApts(sAdequateAptICAOs)

            Me.c_sMinFL = CStr(dr.Item("MinFL"))
            Me.c_sMaxFL = CStr(dr.Item("MaxFL"))
            Me.c_sFIRs = CStr(dr.Item("CurFIR"))
            Me.c_boHideFIRNOTAMs = boHideFIRNOTAMs
            Me.c_sATCEET = CStr(dr.Item("ATCEET"))
            Me.c_sATCFL = CStr(dr.Item("ATCFL"))
            Me.c_sSTD = CStr(dr.Item("SchTimeDep"))
            Me.c_sFlightLogID = CStr(dr.Item("FlightLogID"))
            Me.c_iFlightIDInt = iFlightIDInt
        End If
    End Sub

    ''' <summary>
    ''' Builds the flight from caller values with no flight-log read. FlightIDInt, ATCEET and ATCFL
    ''' are left unset, and sFltName becomes FlightLogID. The EXOPS and adequate strings default to
    ''' ####, which gives empty lists.
    ''' </summary>
    Public Sub New(sPPSName As String, sFltName As String, sDepAPT As String, sSTDasFlightLogsTblFmt As String, sDestAPT As String, sAlternAptICAOs As String, sFIRICAOs As String, sMinFL As String, sMaxFL As String, Optional boHideFIRNOTAMs As Boolean = False, Optional boDontLoadRwyList_param As Boolean = False, Optional boDontLoadCountry_param As Boolean = False, Optional sEXOPSAltAptIACOs As String = "####", Optional sAdeqAptICAOs As String = "####")

        ' As in the ID constructor, only these two airports receive the runway and country flags.
        c_oDeptApt = New Airport(sDepAPT, boDontLoadRwyList_param, boDontLoadCountry_param)
        c_oDestApt = New Airport(sDestAPT, boDontLoadRwyList_param, boDontLoadCountry_param)
        GetAnyAlternateApts(sAlternAptICAOs)
        GetAnyEXOPSAltApts(sEXOPSAltAptIACOs)
        GetAnyAdequateApts(sAdeqAptICAOs)

        Me.c_sMinFL = sMinFL
        Me.c_sMaxFL = sMaxFL
        Me.c_sFIRs = sFIRICAOs
        Me.c_boHideFIRNOTAMs = boHideFIRNOTAMs
        Me.c_sSTD = sSTDasFlightLogsTblFmt
        Me.c_sFlightLogID = sFltName
    End Sub

    ''' <summary>
    ''' Reads from the planning database, while the slot and filed flight-plan lookups below read
    ''' from the SELNOTIX_WEB database.
    ''' </summary>
    Public Shared Function GetAnyNumberOfFlightLogs(sFlightIDInts As String) As DataTable
        Dim dt As New DataTable
        Dim sSQL As String = "as_WebCB_GetAnyNumberOfFlightLogsByIDList_InclATCEtc"
        Using cn As New SqlClient.SqlConnection(Legacy.DataBase.SqlConnStr(Legacy.DataBases.PLANNINGAPP))
            Using myCommand As New SqlClient.SqlCommand

                With myCommand
                    .CommandText = sSQL
                    .Connection = cn
                    .CommandType = CommandType.StoredProcedure
                    ' The whole ID list travels as one string parameter and the procedure handles
                    ' it; the first constructor passes a single ID.
                    .Parameters.AddWithValue("@sIDInts", sFlightIDInts)
                End With
                Dim da As New SqlClient.SqlDataAdapter
                da.SelectCommand = myCommand
                ' The connection is opened before Fill and closed when the Using block disposes
                ' it. If the procedure returns no rows, callers get an empty table rather than
                ' Nothing.
                cn.Open()
                da.Fill(dt)
            End Using
        End Using
        Return dt
    End Function
    ''' <summary>
    ''' Uses the same pattern but a different stored procedure. The first constructor needs columns
    ''' such as ATCEET and ATCFL from GetAnyNumberOfFlightLogs, so check those columns before
    ''' swapping this one in there.
    ''' </summary>
    Public Shared Function GetAnyNumberOfFlightLogs_LtdFieldsOnly(sFlightIDInts As String, Optional drSingleFlightLog As DataRow = Nothing) As DataTable
        Dim dt As New DataTable
        Dim sSQL As String = "as_WebCB_GetAnyNumberOfFlightLogsByIDList2"
        Using cn As New SqlClient.SqlConnection(Legacy.DataBase.SqlConnStr(Legacy.DataBases.PLANNINGAPP))
            Using myCommand As New SqlClient.SqlCommand

                With myCommand
                    .CommandText = sSQL
                    .Connection = cn
                    .CommandType = CommandType.StoredProcedure
                    .Parameters.AddWithValue("@sIDInts", sFlightIDInts)
                End With
                Using da As New SqlClient.SqlDataAdapter
                    da.SelectCommand = myCommand
                    cn.Open()
                    da.Fill(dt)
                End Using
            End Using
        End Using
        Return dt
    End Function

    ''' <summary>
    ''' Returns whatever rows the slot procedure yields for one flight, matched jointly on PPS name,
    ''' flight log ID and scheduled departure. ChkForAmexsyCTOT_SingleFlightLog calls the same
    ''' procedure.
    ''' </summary>
    Public Shared Function GetAmexsyTimesInfo_SingleFlightLog(sPPSName As String, sFlightName As String, sSTD As String) As DataTable
        Dim dt As New DataTable
        Dim sSQL As String = "AS_AMEXSY_GetEOBTAndCTOTForFlightByFlightlogIdSchTimeDep"
        Using cn As New SqlClient.SqlConnection(Legacy.DataBase.SqlConnStr(Legacy.DataBases.SELNOTIX_WEB))

            Using myCommand As New SqlClient.SqlCommand
                With myCommand
                    .CommandText = sSQL
                    .Connection = cn
                    .CommandType = CommandType.StoredProcedure
                    With .Parameters
                        .AddWithValue("@PPSName", sPPSName)
                        .AddWithValue("@FlightLogId", sFlightName)
                        .AddWithValue("@SchTimeDep", sSTD)
                    End With
                End With
                Using da As New SqlClient.SqlDataAdapter
                    da.SelectCommand = myCommand
                    cn.Open()
                    da.Fill(dt)
                End Using
            End Using
        End Using
        Return dt
    End Function
    ''' <summary>
    ''' Returns True as soon as the procedure yields at least one row, without reading any column
    ''' values; no rows gives False.
    ''' </summary>
    Public Shared Function ChkForAmexsyCTOT_SingleFlightLog(sPPSName As String, sFlightName As String, sSTD As String) As Boolean
        Dim boRetVal As Boolean = False
        Dim sSQL As String = "AS_AMEXSY_GetEOBTAndCTOTForFlightByFlightlogIdSchTimeDep"
        Using cn As New SqlClient.SqlConnection(Legacy.DataBase.SqlConnStr(Legacy.DataBases.SELNOTIX_WEB))

            Using myCommand As New SqlClient.SqlCommand
                With myCommand
                    .CommandText = sSQL
                    .Connection = cn
                    .CommandType = CommandType.StoredProcedure
                    With .Parameters
                        .AddWithValue("@PPSName", sPPSName)
                        .AddWithValue("@FlightLogId", sFlightName)
                        .AddWithValue("@SchTimeDep", sSTD)
                    End With
                    cn.Open()
                    ' One Read is enough for the answer, and the nested Using blocks close the
                    ' reader before the connection.
                    Using dr As SqlClient.SqlDataReader = myCommand.ExecuteReader
                        If dr.Read Then
                            boRetVal = True
                        End If
                    End Using
                End With
            End Using
        End Using
        Return boRetVal
    End Function
    ''' <summary>
    ''' Fetches the filed flight-plan messages matched on the five parameters and joins them with a
    ''' blank line between each. For example, rows "A" and "B" give "A", CRLF, CRLF, "B"; no rows
    ''' gives an empty string.
    ''' </summary>
    Public Shared Function GetAnyAmexsyFplMsgs_SingleFlt(sAmexsyFlightLogID As String, sSTD As String, sPPSName As String, sDepICAO As String, sDestICAO As String) As String
        Dim sRetVal As String = ""
        Dim dt As New DataTable
        Dim sSQL As String = "AS_AMEXSY_GetFPLMsgsForFlightByFlightlogIdSchTimeDep"
        Using cn As New SqlClient.SqlConnection(Legacy.DataBase.SqlConnStr(Legacy.DataBases.SELNOTIX_WEB))

            Using myCommand As New SqlClient.SqlCommand
                With myCommand
                    .CommandText = sSQL
                    .Connection = cn
                    .CommandType = CommandType.StoredProcedure
                    With .Parameters
                        .AddWithValue("@PPSName", sPPSName)
                        .AddWithValue("@FlightLogId", sAmexsyFlightLogID)
                        .AddWithValue("@ADEP", sDepICAO)
                        .AddWithValue("@DEST", sDestICAO)
                        .AddWithValue("@SchTimeDep", sSTD)
                    End With
                End With
                Using da As New SqlClient.SqlDataAdapter
                    da.SelectCommand = myCommand
                    cn.Open()
                    da.Fill(dt)
                End Using
            End Using
        End Using

        Dim boFirstMsgYet As Boolean = True
        Dim aloFplMsgs As New ArrayList
        For Each dr As DataRow In dt.Rows
            ' Each row's text is normalised before joining, so line breaks inside a message are
            ' already CRLF. A DBNull text makes CStr throw.
            aloFplMsgs.Add(RemoveAnyExtraLnBreaksEtc(CStr(dr("text"))))
        Next
        For Each sFplMsg As String In aloFplMsgs
            ' The flag keeps the separator off the front of the first message.
            If boFirstMsgYet Then
                boFirstMsgYet = False
            Else
                sRetVal &= vbCrLf & vbCrLf
            End If
            sRetVal &= sFplMsg
        Next

        Return sRetVal
    End Function
    ''' <summary>
    ''' Normalises every line break to CRLF, collapses runs of breaks, removes Chr(2) characters and
    ''' trims at most one break from each end.
    ''' </summary>
    Public Shared Function RemoveAnyExtraLnBreaksEtc(sSourceText As String) As String
        Dim sRetVal As String = ""
        ' CRLF is replaced first so its LF is not turned into a second marker by the single-LF
        ' step. After these four lines, every CR, LF or CRLF has become one marker.
        sSourceText = sSourceText.Replace(vbCrLf, "{vbcrlf}")
        sSourceText = sSourceText.Replace(vbLf & vbLf, "{vbcrlf}")
        sSourceText = sSourceText.Replace(vbLf, "{vbcrlf}")
        sSourceText = sSourceText.Replace(vbCr, "{vbcrlf}")
        ' Every run of markers is collapsed to one, e.g. "A{vbcrlf}{vbcrlf}{vbcrlf}{vbcrlf}B" gives
        ' "A{vbcrlf}B".
        Do While sSourceText.Contains("{vbcrlf}{vbcrlf}")
            sSourceText = sSourceText.Replace("{vbcrlf}{vbcrlf}", "{vbcrlf}")
        Loop
        sSourceText = sSourceText.Replace("{vbcrlf}", vbCrLf)
        ' Chr(2) is removed after collapsing, so breaks it separated stay doubled. For example,
        ' "A", CRLF, Chr(2), CRLF, "B" ends as "A", CRLF, CRLF, "B".
        sSourceText = sSourceText.Replace(Chr(2), "")
        sRetVal = sSourceText
        ' Only one leading CRLF is stripped; a second can remain only in the Chr(2) case above.
        If Microsoft.VisualBasic.Left(sRetVal, 2) = vbCrLf Then
            sRetVal = sRetVal.Substring(2)
        End If
        ' After conversion every LF ends a CRLF, so dropping two characters removes exactly one
        ' trailing CRLF: "A" followed by CRLF becomes "A".
        If Microsoft.VisualBasic.Right(sRetVal, 1) = vbLf Then
            sRetVal = sRetVal.Substring(0, sRetVal.Length - 2)
        End If
        Return sRetVal
    End Function

#Region "public properties"

    Public Property FlightIDInt() As Integer
        Get
            Return c_iFlightIDInt
        End Get
        Set(ByVal Value As Integer)
            c_iFlightIDInt = Value
        End Set
    End Property
    Public Property FlightLogID() As String
        Get
            Return c_sFlightLogID
        End Get
        Set(ByVal Value As String)
            c_sFlightLogID = Value
        End Set
    End Property

    Public ReadOnly Property DepartureAirport() As Airport
        Get
            Return c_oDeptApt
        End Get
    End Property

    Public ReadOnly Property DestinationAirport() As Airport
        Get
            Return c_oDestApt
        End Get
    End Property

    Public ReadOnly Property AlternateAirports() As Airports
        Get
            Return c_oAlternateApts
        End Get
    End Property
    ''' <summary>
    ''' Returns the live list, so changes made by callers show in the flight; its order follows the
    ''' packed string.
    ''' </summary>
    Public ReadOnly Property AlternateAirportICAOs() As ArrayList
        Get
            Return c_salAlternateAptICAOs
        End Get
    End Property
    ''' <summary>
    ''' No property exposes the EXOPS Airport objects; they are reachable only through the public
    ''' field c_oEXOPSAltApts.
    ''' </summary>
    Public ReadOnly Property EXOPSAltAptICAOs() As ArrayList
        Get
            Return c_alsEXOPSAltAptICAOs
        End Get
    End Property
    ''' <summary>
    ''' Unlike the alternate and EXOPS lists, adequate airports have no matching ICAO list.
    ''' </summary>
    Public ReadOnly Property AdequateAirports() As Airports
        Get
            Return c_oAdequateApts
        End Get
    End Property


    Public ReadOnly Property STD() As String
        Get
            Return c_sSTD
        End Get
    End Property

    Public ReadOnly Property MinFL() As String
        Get
            Return c_sMinFL
        End Get
    End Property

    Public ReadOnly Property MaxFL() As String
        Get
            Return c_sMaxFL
        End Get
    End Property

    Public ReadOnly Property FIRs() As String
        Get
            Return c_sFIRs
        End Get
    End Property


    Public ReadOnly Property ATCEET() As String
        Get
            Return c_sATCEET
        End Get
    End Property
    Public ReadOnly Property ATCFL() As String
        Get
            Return c_sATCFL
        End Get
    End Property

    ''' <summary>
    ''' Reads the current UTC time on every access, so callers that need one fixed stamp should read
    ''' it once.
    ''' </summary>
    Public ReadOnly Property WXSearchNote() As String
        Get
            Return "(WX search performed " _
            & Format(DateTime.UtcNow, "yyyy-MM-dd HH:mm:ss") & " Z, for METAR, TAF, LONG TAF and SIGMET.)"
        End Get
    End Property

    Public ReadOnly Property NOTAMSearchNote() As String
        Get
            ' The text is fixed apart from the UTC stamp and the optional FIR sentence; this
            ' property only describes the search and filters nothing itself.
            Dim sRetVal As String = "(NOTAM search performed " &
                Format(DateTime.UtcNow, "yyyy-MM-dd HH:mm:ss") & " Z." & vbCrLf &
                "Searched for NOTAMs with validity within the time period" _
                & " STD + 12 hours." & vbCrLf
            ' The flight-level sentence is about FIR NOTAMs, so it is left out when HideFIRNOTAMs
            ' is True.
            If Not c_boHideFIRNOTAMs Then
                sRetVal &= "Search for FIR NOTAMs additionally limited to relevant" _
                & " flight level range." & vbCrLf
            End If
            sRetVal &= "All NOTAMs with Q-codes QKKKK and QTTTT excluded." & vbCrLf &
             "Details on any NOTAMs which may have been excluded in accordance with" & vbCrLf & "company" &
                " policy, and/or by user, listed at end of NOTAM search result.)"
            Return sRetVal
        End Get
    End Property

    Public Property HideFIRNOTAMs() As Boolean
        Get
            Return c_boHideFIRNOTAMs
        End Get
        Set(ByVal value As Boolean)
            Me.c_boHideFIRNOTAMs = value
        End Set
    End Property
    Public ReadOnly Property NOTAMs() As String
        Get
            Return c_sbNOTAMs.ToString
        End Get
    End Property

    Public ReadOnly Property LogText() As String
        Get
            Return c_sLogText
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Splits a packed string into four-character ICAO codes and adds an Airport and its code for
    ''' each. For example, "AAAABBBBCCCC" gives AAAA, BBBB and CCCC. A string starting with ####
    ''' means none, an empty string skips the loop, and a trailing piece shorter than four
    ''' characters ends it, so "AAAABBB" yields only AAAA. The lists are never cleared, so calling
    ''' twice with the same string duplicates entries.
    ''' </summary>
    Public Sub GetAnyAlternateApts(sAlternateAptICAOs As String, Optional boDontLoadRwyList_param As Boolean = False, Optional boDontLoadCountry_param As Boolean = False)

        If Microsoft.VisualBasic.Left(sAlternateAptICAOs, 4) = "####" Then Exit Sub

        Dim sICAO As String
        Dim i As Integer
        ' Stepping by 4 from position 1 matches Mid's 1-based start, so each i begins one code.
        For i = 1 To Microsoft.VisualBasic.Len(sAlternateAptICAOs) Step 4
            sICAO = Microsoft.VisualBasic.Mid(sAlternateAptICAOs, i, 4)
            If Microsoft.VisualBasic.Len(sICAO) <> 4 Then
                Exit For
            End If
            c_oAlternateApts.AddAirport(New Airport(sICAO, boDontLoadRwyList_param, boDontLoadCountry_param))
            c_salAlternateAptICAOs.Add(sICAO)
        Next

    End Sub

    ''' <summary>
    ''' Same parsing and edge cases as GetAnyAlternateApts, filling the EXOPS Airport list and its
    ''' ICAO list.
    ''' </summary>
    Public Sub GetAnyEXOPSAltApts(sEXOPSAltAptICAOs As String, Optional boDontLoadRwyList_param As Boolean = False, Optional boDontLoadCountry_param As Boolean = False)
        If Microsoft.VisualBasic.Left(sEXOPSAltAptICAOs, 4) = "####" Then Exit Sub

        Dim sICAO As String
        Dim i As Integer
        For i = 1 To Microsoft.VisualBasic.Len(sEXOPSAltAptICAOs) Step 4
            sICAO = Microsoft.VisualBasic.Mid(sEXOPSAltAptICAOs, i, 4)
            If Microsoft.VisualBasic.Len(sICAO) <> 4 Then
                Exit For
            End If
            c_oEXOPSAltApts.AddAirport(New Airport(sICAO, boDontLoadRwyList_param, boDontLoadCountry_param))
            c_alsEXOPSAltAptICAOs.Add(sICAO)
        Next

    End Sub

    ''' <summary>
    ''' Same parsing and edge cases as GetAnyAlternateApts, but it keeps only the Airport objects
    ''' and records no ICAO list.
    ''' </summary>
    Public Sub GetAnyAdequateApts(sAdequateAptICAOs As String, Optional boDontLoadRwyList_param As Boolean = False, Optional boDontLoadCountry_param As Boolean = False)

        If Microsoft.VisualBasic.Left(sAdequateAptICAOs, 4) = "####" Then Exit Sub

        Dim sICAO As String
        Dim i As Integer
        For i = 1 To Microsoft.VisualBasic.Len(sAdequateAptICAOs) Step 4
            sICAO = Microsoft.VisualBasic.Mid(sAdequateAptICAOs, i, 4)
            If Microsoft.VisualBasic.Len(sICAO) <> 4 Then
                Exit For
            End If
            c_oAdequateApts.AddAirport(New Airport(sICAO, boDontLoadRwyList_param, boDontLoadCountry_param))
        Next

    End Sub

End Class
End Namespace
