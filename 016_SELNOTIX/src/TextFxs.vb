' Shared helpers that turn plain text into HTML spacing and line breaks, read and rewrite values
' in link query strings, build flight labels of the form "name (STD ...)" with optional EOBT/CTOT
' text, and do small formatting jobs. The label methods feed into each other. GetFlightLabel wraps
' one flight into one-element lists and calls the ArrayList overload of GetFlightsLabels. That
' overload calls GetAnyAmexsyTimesInfoToAppendToFltLbl for each flight when flight log IDs are
' given. The DataTable and ID-string overloads both fill their result through
' GetFlightLabels_UseDataSetAsSource. GetDelimitedQueryStringValue builds on
' ExtractQueryStringValue. There are no fields, so nothing is kept between calls.
Imports System.Text
Imports System.Text.RegularExpressions

Public Class TextFxs

    Public Overloads Shared Function DblVbSpaceToHtml(ByVal sText As String) As String
        Dim sb As New StringBuilder(sText)
        ' Spaces are replaced in pairs, so an odd run leaves one plain space. Three spaces become
        ' "&nbsp;&nbsp; ".
        Return sb.Replace("  ", "&nbsp;&nbsp;").ToString
    End Function

    Public Overloads Shared Function VbLnBreakToHtml(ByVal sText As String) As String
        ' CrLf is replaced before a lone Lf, so a CRLF pair becomes a single "<BR>" rather than
        ' two; a lone CR is left as it is.
        Return Replace(Replace(sText, ControlChars.CrLf, "<BR>"), ControlChars.Lf, "<BR>")
    End Function


    Public Overloads Shared Function ExtractDomain(ByVal sURL As String, ByVal sRawURL As String) As String
        Return Mid(Left(sURL, InStr(sURL, sRawURL) - 1), InStr(sURL, "//") + 2)
    End Function

    Public Overloads Shared Function GetAmexsyFlightLogIDFromCBFlightNameAndATCID(ByVal sATCID As String, ByVal sCBFlightName As String) As String
        Dim sFlightLogID As String = sATCID

        ' Checks the fourth character from the end. A name ending in "-" followed by three
        ' characters contributes its last 8 characters, and any other name contributes its last
        ' 10.
        If Right(sCBFlightName, 4).Substring(0, 1) = "-" Then
            sFlightLogID &= Right(sCBFlightName, 8)
            'if the above substring is not "-", then the two digits received as suffix of flights are not included here.
        Else
            sFlightLogID &= Right(sCBFlightName, 10)
        End If

        Return sFlightLogID
    End Function


    Public Overloads Shared Function GetFlightLabel(ByVal sFlightLogName As String, ByVal sSTD As String, Optional ByVal boUseBulletPrefix As Boolean = False, Optional ByVal boNoCompanyICAOPrefix As Boolean = False) As String
        Dim slsFlightLogNames As New ArrayList
        Dim sLabel As String
        Dim slsSTDs As New ArrayList
        Dim slsLabels As New ArrayList

        If boNoCompanyICAOPrefix Then
            ' Drops the first three characters, so the name must have at least three or Substring
            ' throws.
            sFlightLogName = sFlightLogName.Substring(3)
        End If
        slsFlightLogNames.Add(sFlightLogName)
        slsSTDs.Add(sSTD)
        ' The ICAO prefix option is left at its default, since any prefix has already been removed above.
        slsLabels = TextFxs.GetFlightsLabels(slsFlightLogNames, slsSTDs, boUseBulletPrefix)
        If slsLabels.Count = 1 Then
            sLabel = CStr(slsLabels.Item(0))
        Else
            sLabel = "[Failed to get flight name]"
        End If

        Return sLabel
    End Function

    Public Overloads Shared Function GetFlightsLabels(ByVal alsDisplayFlightNames As ArrayList, ByVal alsSTDs As ArrayList, Optional ByVal boUseBulletPrefix As Boolean = False, Optional ByVal boNoCompanyICAOPrefix As Boolean = False, Optional ByVal alsAmexsyFlightLogIDs As ArrayList = Nothing, Optional ByVal sPPSName As String = "") As ArrayList

        Dim alsFlightsLabels As New ArrayList

        Dim sb As New StringBuilder
        Dim sFlightDispName As String
        Dim i As Integer
        ' Each name is paired by position i with alsSTDs and, when given, alsAmexsyFlightLogIDs,
        ' so those lists need at least as many items as there are names.
        For Each sFlightDispName In alsDisplayFlightNames

            With sb
                If boUseBulletPrefix Then
                    .Append("• ")
                End If
                If boNoCompanyICAOPrefix Then
                    .Append(sFlightDispName.Substring(3))
                Else
                    .Append(sFlightDispName)
                End If
                .Append(" (STD ")
                ' Only the last six characters of the STD's text form are shown. For example, a
                ' name "XY100" with an STD whose text ends "121530" gives "XY100 (STD 121530)".
                .Append(Right(Format(alsSTDs(i), ""), 6))
                .Append(")")

                If Not IsNothing(alsAmexsyFlightLogIDs) Then
                    ' The EOBT/CTOT text is appended only when a list of flight log IDs is passed;
                    ' sPPSName is simply handed through to the lookup.
                    .Append(GetAnyAmexsyTimesInfoToAppendToFltLbl(sPPSName, CStr(alsAmexsyFlightLogIDs(i)), CStr(alsSTDs(i))))
                End If

            End With

            alsFlightsLabels.Add(sb.ToString)
            ' Clears the reused builder; without this, each label would also contain all earlier
            ' labels.
            sb.Length = 0

            i += 1
        Next

        Return alsFlightsLabels

    End Function

    ''' <summary>For specified flight, use amexsy fields to get EOBT, CTOT 
    ''' [amexsy fields: ADCA_flightid_tcmid, ADCA_flightid_date, ADCA_flightid_ident, ADCA_depapt, ADCA_eobt, ADCA_ctot, ADCA_depdelay, ADCA_depdelaycode]. 
    ''' Return this information as a string to append to an existing flight label</summary>
    Public Overloads Shared Function GetAnyAmexsyTimesInfoToAppendToFltLbl(ByVal sPPSName As String, ByVal sAmexsyFlightLogID_CurFlt As String, ByVal sSTD_CurFlt As String) As String
        ' Adds text only when the lookup returns exactly one row; zero or several rows give "".
        ' Each time is trimmed and then skipped if it is DBNull or blank. For example, EOBT " 0930
        ' " with a DBNull CTOT gives "   EOBT 0930". When both are present, CTOT follows EOBT,
        ' each part starting with three spaces.
        Dim sAmexsyTimesInfoToAppend As String = ""

        Dim dt As DataTable = Nothing
        dt = FlightPlanning.Flight.GetAmexsyTimesInfo_SingleFlightLog(sPPSName, sAmexsyFlightLogID_CurFlt, sSTD_CurFlt)
        If dt.Rows.Count = 1 Then

            ' "And" does not short-circuit, so both tests are always evaluated; the row lookup
            ' runs twice.
            If dt.Rows(0)("EOBT") IsNot Nothing And Not IsDBNull(dt.Rows(0)("EOBT")) Then
                Dim sEOBT_AmexsyFormat As String = Trim(CStr(dt.Rows(0)("EOBT")))
                If sEOBT_AmexsyFormat.Length > 0 Then
                    'Append EOBT flight label extra info.
                    sAmexsyTimesInfoToAppend &= "   EOBT " & sEOBT_AmexsyFormat
                End If
            End If
            If dt.Rows(0)("CTOT") IsNot Nothing And Not IsDBNull(dt.Rows(0)("CTOT")) Then
                Dim sCTOT_AmexsyFormat As String = Trim(CStr(dt.Rows(0)("CTOT")))
                If sCTOT_AmexsyFormat.Length > 0 Then
                    'Append CTOT flight label extra info.
                    sAmexsyTimesInfoToAppend &= "   CTOT " & sCTOT_AmexsyFormat
                End If
            End If
        End If

        Return sAmexsyTimesInfoToAppend
    End Function

    Public Overloads Shared Function GetFlightsLabels(ByVal dtFlightRecords As DataTable, Optional ByVal boUseBulletPrefix As Boolean = False, Optional ByVal boNoCompanyICAOPrefix As Boolean = False) As ArrayList
        Dim alsFlightsLabels As New ArrayList
        ' The caller gets a fresh list, so the filler's habit of appending does not mix in earlier
        ' labels.
        GetFlightLabels_UseDataSetAsSource(dtFlightRecords, alsFlightsLabels, boUseBulletPrefix, boNoCompanyICAOPrefix)
        Return alsFlightsLabels
    End Function

    Public Overloads Shared Function GetFlightsLabels(ByVal sFlightIDInts As String, Optional ByVal boUseBulletPrefix As Boolean = False, Optional ByVal boNoCompanyICAOPrefix As Boolean = False) As ArrayList
        ' The returned table must hold "FlightLogID" and "SchTimeDep" columns, since the filler
        ' reads both for every row.
        Dim dt As DataTable = FlightPlanning.Flight.GetAnyNumberOfFlightLogs_LtdFieldsOnly(sFlightIDInts, Nothing)
        Dim slsFlightsLabels As New ArrayList
        GetFlightLabels_UseDataSetAsSource(dt, slsFlightsLabels, boUseBulletPrefix, boNoCompanyICAOPrefix)
        Return slsFlightsLabels
    End Function

#Region "Alt. Structure for GetFlightLabel Functions"
    ''' <summary>
    ''' Appends to the list it is given without clearing it, so existing items stay ahead of the new
    ''' labels. The label layout matches the ArrayList overload, but no EOBT/CTOT text is added.
    ''' </summary>
    Public Overloads Shared Sub GetFlightLabels_UseDataSetAsSource(ByRef dtFlightRecords As DataTable, ByRef alsFlightsLabels As ArrayList, ByVal boUseBulletPrefix As Boolean, Optional ByRef boNoCompanyICAOPrefix As Boolean = False)

        Dim sb As New StringBuilder
        Dim drFlightLogRecord As DataRow
        For Each drFlightLogRecord In dtFlightRecords.Rows
            With sb
                If boUseBulletPrefix Then
                    .Append("• ")
                End If
                If boNoCompanyICAOPrefix Then
                    ' Uses ToString before Substring, so the ID must have at least three
                    ' characters when the prefix is dropped.
                    .Append(drFlightLogRecord("FlightLogID").ToString.Substring(3))
                Else
                    .Append(drFlightLogRecord("FlightLogID"))
                End If
                .Append(" (STD ")
                .Append(Right(Format(drFlightLogRecord("SchTimeDep"), ""), 6))
                .Append(")")
            End With
            alsFlightsLabels.Add(sb.ToString)
            sb.Length = 0
        Next

    End Sub

#End Region

    Public Overloads Shared Function FlightInfoItemAsClearText(ByVal sItemType As String) As String
        Dim sItemTypeAsClearText As String

        ' Each item can be given either by name or by its number. No case lists "4", so "4" and
        ' any other unlisted text fall to the same "Unknown Item" text as "11".
        Select Case sItemType

            Case "Messages", "0"
                sItemTypeAsClearText = "Messages"

            Case "Log", "1"
                sItemTypeAsClearText = "Flight Log"

            Case "WX", "2"
                sItemTypeAsClearText = "WX"

            Case "NOTAMs", "3"
                sItemTypeAsClearText = "NOTAMs"

            Case "ATCFlightPlanShort", "5"
                sItemTypeAsClearText = "Short ATC Flight Plan"

            Case "ATCFlightPlanFull", "6"
                sItemTypeAsClearText = "Full ATC Flight Plan"

            Case "WXCharts", "7"
                sItemTypeAsClearText = "WX Charts"

            Case "UploadedDocuments", "8"
                sItemTypeAsClearText = "Uploaded Documents"


            Case "RunwayAnalysis", "9"
                sItemTypeAsClearText = "Runway Analysis"


            Case "AcukwikAirportInfo", "10"
                sItemTypeAsClearText = "Acukwik Airport Info"


            Case "UnknownItem", "11"
                sItemTypeAsClearText = "Unknown Item"


            Case Else
                sItemTypeAsClearText = "Unknown Item"

        End Select

        Return sItemTypeAsClearText
    End Function

    Public Overloads Shared Function ExtractQueryStringValue(ByVal sLink As String, ByVal sQueryStringName As String) As String
        Dim sQueryStringValue As String
        ' The name may appear anywhere in the link to pass this test, but a value is taken only
        ' from a pair that starts with name followed by "=". If no pair matches, the uninitialised
        ' string (Nothing) is returned.
        If InStr(sLink, "?") > 0 And InStr(sLink, sQueryStringName) > 0 Then
            Dim sLinksQueryStringOnly As String = Mid(sLink, InStr(sLink, "?") + 1)
            ' With a single pair, the text after its first "=" is returned when the pair has the
            ' name.
            If InStr(sLinksQueryStringOnly, "&") > 0 Then     '  i.e. there is more than one QueryStringValue
                Dim v As Array = Split(sLinksQueryStringOnly, "&")
                Dim sQSV As String
                ' Only the first matching pair is used. The value is everything after that pair's
                ' first "=", so "id=a=b" yields "a=b". For example, "p.aspx?x=1&id=5" with name
                ' "id" gives "5".
                For Each sQSV In v
                    If InStr(sQSV, sQueryStringName & "=") = 1 Then
                        sQueryStringValue = Mid(sQSV, InStr(sQSV, "=") + 1)
                        Exit For
                    End If
                Next
            ElseIf InStr(sLinksQueryStringOnly, sQueryStringName & "=") = 1 Then
                sQueryStringValue = Mid(sLinksQueryStringOnly, InStr(sLinksQueryStringOnly, "=") + 1)
            End If
        End If
        Return sQueryStringValue
    End Function

    Public Overloads Shared Function ReplaceQueryStringValue(ByVal sLink As String, ByVal sQueryStringName As String, ByVal sReplacementValue As String) As String
        Dim sLinkWithAmendment As String
        ' When the link has no "?" or never mentions the name, it is returned unchanged.
        If InStr(sLink, "?") > 0 And InStr(sLink, sQueryStringName) > 0 Then
            Dim iPosition As Integer = InStr(sLink, "?")
            Dim sLinksPath As String = Left(sLink, iPosition - 1)
            Dim sLinksQueryStringOnly As String = Mid(sLink, InStr(sLink, "?") + 1)

            If InStr(sLinksQueryStringOnly, "&") > 0 Then

                Dim v As Array = Split(sLinksQueryStringOnly, "&")
                Dim sQSV As String
                ' Tracks the position in sLink where the current pair begins: one past the "?" for
                ' the first pair.
                Dim iPairStart As Integer = iPosition + 1

                For Each sQSV In v
                    If InStr(sQSV, sQueryStringName & "=") = 1 Then

                        ' The position comes from where the matching pair starts in the
                        ' link, and the kept prefix runs through its "=". For
                        ' "p.aspx?a=1&id=5&b=2" with name "id" and value "9": position 12 + 2 =
                        ' 14, prefix "p.aspx?a=1&id=", tail from 16 is "&b=2", giving
                        ' "p.aspx?a=1&id=9&b=2".
                        Dim iStartPosition As Integer = iPairStart + Len(sQueryStringName)
                        Dim sLinkUpToAndAfterQueryStringName As String = Left(sLink, iStartPosition)
                        Dim sExistingQueryStringValue As String = Mid(sQSV, InStr(sQSV, "=") + 1)
                        ' The tail starts just after the old value, so any later pairs are kept
                        ' untouched.
                        Dim sLinkAfterExistingQSV As String = Mid(sLink, Len(sLinkUpToAndAfterQueryStringName) + Len(sExistingQueryStringValue) + 1)
                        sLinkWithAmendment = sLinkUpToAndAfterQueryStringName & sReplacementValue & sLinkAfterExistingQSV

                        Exit For
                    End If
                    ' Moves past this pair and the "&" that follows it.
                    iPairStart += Len(sQSV) + 1
                Next
            ElseIf InStr(sLinksQueryStringOnly, sQueryStringName & "=") = 1 Then
                ' With a single pair that starts with the name, the query string is rebuilt as
                ' path?name=value; otherwise the link is kept.
                sLinkWithAmendment = sLinksPath & "?" & sQueryStringName & "=" & sReplacementValue
            Else
                sLinkWithAmendment = sLink
            End If
        Else
            sLinkWithAmendment = sLink
        End If


        Return sLinkWithAmendment
    End Function

    Public Overloads Shared Function GetDelimitedQueryStringValue(ByVal sLinkWDelimitedQSValue As String, ByVal sQueryStringName As String, ByVal sDelimiter As String) As ArrayList
        Dim alsQSVFromDelimList As New ArrayList
        ' Both link and name are upper-cased, so the lookup ignores case and the returned values
        ' come back in upper case. For example, "p.aspx?ids=a,b" with name "IDS" and "," gives "A"
        ' and "B".
        Dim sString As String = ExtractQueryStringValue(UCase(sLinkWDelimitedQSValue), UCase(sQueryStringName))
        Dim arrCaseDetails As Array = Split(UCase(sString), UCase(sDelimiter))
        alsQSVFromDelimList.AddRange(arrCaseDetails)
        'UCase needed because links can have QS names with UpperCase characters and Split is Case sensitive.
        Return alsQSVFromDelimList
    End Function

    ''' <summary>For any family of things strung together in a Delimited List</summary>
    Public Overloads Shared Function AssembleDelimitedList(ByVal sDelimiter As String, ByVal alTheListValues As ArrayList, ByVal boIntegerValues As Boolean) As String
        Dim sb As New StringBuilder
        Dim bFirstTime As Boolean = True
        If Not boIntegerValues Then
            Dim sValue As String
            For Each sValue In alTheListValues
                If bFirstTime Then
                    bFirstTime = False
                Else
                    sb.Append(sDelimiter)
                End If
                sb.Append(sValue)
            Next
        Else
            Dim iValue As Integer
            ' In the integer branch, each element is converted to Integer by the loop before it is
            ' turned back into text.
            For Each iValue In alTheListValues
                If bFirstTime Then
                    bFirstTime = False
                Else
                    sb.Append(sDelimiter)
                End If
                sb.Append(Format(CStr(iValue), ""))
            Next
        End If
        Return sb.ToString
    End Function

    Public Overloads Shared Function ListOrderPrefix(ByVal ItemsInListSoFar As Integer) As String
        Dim sItemsInListSoFar As String = Format(ItemsInListSoFar.ToString, "")
        ' Pads single-character numbers to two characters: 7 gives "07" and 12 stays "12". Numbers
        ' of three or more digits are not cut, and -5 is already two characters so it stays "-5".
        If Len(sItemsInListSoFar) > 1 Then
            Return sItemsInListSoFar
        Else
            Return "0" & sItemsInListSoFar
        End If
    End Function

    Public Overloads Shared Function FlightGroupNonCompactingPrefix(ByVal iFlightOrderNumber As Integer, ByVal iFlightTotal As Integer) As String
        ' For example, flight 2 of 5 gives "FGNC_F2:5_".
        Return "FGNC_F" & Format(iFlightOrderNumber, "") & ":" & Format(iFlightTotal, "") & "_"
    End Function

    Public Overloads Shared Function ReplaceChars(ByVal sOrigTxt As String, ByVal sCharsToReplace As String, ByVal cReplaceBy As Char, Optional ByRef iReplaceCount As Integer = 0) As String
        Dim sNewText As String = ""
        ' The given characters become a regex character class, so each one is replaced on its own.
        ' Characters with meaning inside a class, such as "]", "\", "-" or a leading "^", change
        ' what is matched.
        Dim sPattern As String = "[" & sCharsToReplace & "]"
        If Regex.IsMatch(sOrigTxt, sPattern) Then
            ' The count is set only when something matches; otherwise the ByRef argument keeps the
            ' value it came in with. For example, "a b c" with " " and "_" gives "a_b_c" and a
            ' count of 2.
            iReplaceCount = Regex.Matches(sOrigTxt, sPattern).Count
            sNewText = Regex.Replace(sOrigTxt, sPattern, CStr(cReplaceBy))
        Else
            sNewText = sOrigTxt
        End If
        Return sNewText
    End Function

    ''' <summary>When a flight had to be recalculated, there is a "-R" suffix.
    ''' This is being trimmed off of the sFlightLogName therefore</summary>
    Public Shared Function RemoveAnyRefreshRecalcSuffix(ByVal sFlightLogName As String) As String
        Dim sFlightLogName_Trimmed As String = sFlightLogName
        ' Removes one trailing "-R" only, and the check is case-sensitive: "X-R-R" becomes "X-R",
        ' while "X-r" is kept.
        If Right(sFlightLogName, 2) = "-R" Then
            sFlightLogName_Trimmed = Mid(sFlightLogName, 1, Len(sFlightLogName) - 2)
        End If

        Return sFlightLogName_Trimmed
    End Function

End Class
