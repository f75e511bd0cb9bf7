' Reads a text file containing a header that starts at "NAT-" followed by lettered track lines and
' "NAR" lines, and turns it into a list of clsNATData. Load reads the whole file and first calls
' LoadNATHeader, ignoring any failure there. It then scans the text line by line. LoadNATHeader
' cuts out the header text, normalises month spellings through CheckMonth, and passes the first
' two time stamps to NatDate to set ValidFrom and ValidTo. NatDate picks the year nearest to
' today, so its results depend on the current clock.
Imports System.IO
Imports System.Text.RegularExpressions
Imports SelnoTix.Legacy.NavItems

Public Class clsNATFile

    ''' <summary>
    ''' LoadNATHeader sets both fields: Body gets the input from the first "NAT-" onward, and Part
    ''' gets the single character right after "NAT-".
    ''' </summary>
    Private Body As String, Part As String
    ''' <summary>
    ''' ValidFrom and ValidTo come from the first and second HHMMZ stamps in the header. A header
    ''' failure in Load leaves them at their earlier values.
    ''' </summary>
    Public ValidFrom As DateTime
    Public ValidTo As DateTime

#Region "Public functions"

    ''' <summary>
    ''' Returns an empty list when the file is missing or empty. Any failure during the scan is
    ''' rethrown wrapped, with the original as inner exception.
    ''' </summary>
    Public Function Load(ByVal Filename As String) As Generic.List(Of clsNATData)
        Try

            Dim str As String = String.Empty
            Dim row As String
            Dim NATData As Generic.List(Of clsNATData) = New Generic.List(Of clsNATData)
            Dim LastNAT As clsNATData = Nothing

            ' A name without a backslash is resolved against WXDir. Any name containing a
            ' backslash is used as given.
            If Filename.IndexOf("\") < 0 Then
                Filename = IO.Path.Combine(SelnoTix.Legacy.PPS2CBSettings.WXDir, Filename)
            End If

            If File.Exists(Filename) Then
                str = File.ReadAllText(Filename)
            End If

            If str IsNot Nothing AndAlso str <> "" Then
                ' Header errors are swallowed so that the track lines still load.
                Try
                    LoadNATHeader(str)
                Catch ex As Exception
                    'Do nothing
                End Try
                Dim StringReader As New StringReader(str)

                row = StringReader.ReadLine
                Do While row IsNot Nothing
                    If row.Trim() <> "" And row.Length > 2 Then
                        ' A track line starts with an ASCII letter A–Z followed by a space, such
                        ' as "B ...". "NAR" lines fail this test because their second character is
                        ' 'A', so they reach the next branch.
                        If Asc(row.Substring(0, 1)) >= 65 And Asc(row.Substring(0, 1)) <= 90 And Asc(row.Substring(1, 1)) = 32 Then
                            LastNAT = New clsNATData(row)
                            NATData.Add(LastNAT)
                        ElseIf row.StartsWith("NAR ") Or row.StartsWith("NAR-") Then
                            ' One NAR line can yield several clsNATData entries, which are
                            ' appended in order. The parsed object is also attached to the most
                            ' recent track line; a NAR line that comes before any track is
                            ' expanded but attached to nothing.
                            Dim NARData As New clsNATNARData(row)
                            For Each tmp As clsNATData In NARData.NATList
                                NATData.Add(tmp)
                            Next
                            If LastNAT IsNot Nothing Then
                                LastNAT.NATNAR = NARData
                            End If
                        End If
                    End If

                    row = StringReader.ReadLine
                Loop
            End If
            Return NATData
        Catch ex As Exception
            Throw New Exception("PPSData - clsNATFile", ex)
        End Try
    End Function

    ''' <summary>
    ''' Returns True or throws; every error is rewrapped with the inner exception's text. The steps
    ''' must run in this order: locate the header, cut off its first line, normalise months, then
    ''' find the stamps.
    ''' </summary>
    Public Function LoadNATHeader(ByVal strNAT As String) As Boolean
        Try

            Dim strSearch As String = "NAT-"
            Dim strStart As String = vbCrLf & "PART"
            Dim result As Integer = 0
            Dim MatchCol As MatchCollection
            Dim str As String
            MatchCol = Regex.Matches(strNAT, strSearch)
            If MatchCol.Count > 0 Then
                ' Match indexes are 0-based while Mid is 1-based, hence the +1.
                result = MatchCol(0).Index + 1
                Body = Mid(strNAT, result)
                result = MatchCol(0).Index + MatchCol(0).Length + 1
                Dim len As Long
                Dim pos As Long
                ' The header ends at the CRLF before "PART" (case-insensitive), or else before
                ' "AMENDMENT". If neither exists, pos is 0, the length goes negative and Mid
                ' throws, which the outer Catch rewraps.
                pos = InStr(result, strNAT, strStart, CompareMethod.Text)
                If pos = 0 Then
                    strStart = vbCrLf & "AMENDMENT"
                    pos = InStr(result, strNAT, strStart, CompareMethod.Text)
                End If
                ' This length stops one character short of the CRLF, dropping the header's last
                ' character. The check below restores it when that character is a Z.
                len = pos - result - 1
                str = Mid(strNAT, result, len)
                ' Forces a line break after "INCLUSIVE" so that the first-line cut below ends
                ' right after it.
                If str.IndexOf("INCLUSIVE" & vbCrLf) < 0 Then
                    str = str.Replace("INCLUSIVE", "INCLUSIVE" & vbCrLf)
                End If
                If Not str.ToUpperInvariant.EndsWith("Z") Then
                    ' As a 0-based index, result+len-1 points exactly at the character the length
                    ' dropped.
                    If strNAT.Substring(result + len - 1, 1).ToUpperInvariant = "Z" Then
                        str += "Z" & vbCrLf
                    End If
                End If
            Else
                Dim strTmp As String = "Ikke en gyldig NAT. Filen skal indeholde følgende syntax: " & strSearch
                Throw New Exception(String.Format("clsNATFile.LoadNATHeader{0}{1}", vbCrLf, strTmp))
            End If

            Part = Left(str, 1)

            ' Everything up to and including the first CRLF is discarded, so the stamp search only
            ' sees the lines after it.
            strSearch = vbCrLf
            MatchCol = Regex.Matches(str, strSearch)
            If MatchCol.Count > 0 Then
                result = MatchCol(0).Index + MatchCol(0).Length + 1
                str = Mid(str, result)
            Else
                Dim strTmp As String = "Ikke en gyldig NAT. Filen skal indeholde følgende syntax: " & strSearch
                Throw New Exception(String.Format("clsNATFile.LoadNATHeader{0}{1}", vbCrLf, strTmp))
            End If

            str = CheckMonth(str)

            ' Each "\d{4}Z" match is a time stamp, and the 12 characters ending at its Z go to
            ' NatDate. For example, in "FROM DEC 06/0100Z" the index is 12 and result is 5. Mid
            ' then yields " DEC 06/0100Z", and Right keeps "DEC 06/0100Z".
            strSearch = "\d{4}Z"
            MatchCol = Regex.Matches(str, strSearch)
            Dim SearchLen As Integer = 13
            Dim tmp As String
            If MatchCol.Count > 0 Then
                result = MatchCol(0).Index - 7
                ' A stamp within the first seven characters has no room for the 7-character
                ' prefix, so the text is taken from the string start instead.
                If result <= 0 Then
                    tmp = Mid(str, 1, SearchLen + result)
                Else
                    tmp = Right(Mid(str, result, 13), 12)
                End If
                ValidFrom = NatDate(tmp)
            Else
                Dim strTmp As String = "Ikke en gyldig NAT. Filen skal indeholde følgende syntax: " & strSearch
                Throw New Exception(String.Format("clsNATFile.LoadNATHeader{0}{1}", vbCrLf, strTmp))
            End If

            ' The second stamp gives ValidTo; fewer than two stamps raises an error.
            If MatchCol.Count > 1 Then
                result = MatchCol(1).Index - 7
                If result <= 0 Then
                    tmp = Mid(str, 1, SearchLen - result)
                Else
                    tmp = Right(Mid(str, result, 13), 12)
                End If
                ValidTo = NatDate(tmp)
            Else
                Dim strTmp As String = "Ikke en gyldig NAT. Filen skal indeholde følgende syntax: " & strSearch & " 2 gange"
                Throw New Exception(String.Format("clsNATFile.LoadNATHeader{0}{1}", vbCrLf, strTmp))
            End If
            Return True
        Catch ex As Exception
            Throw New Exception(String.Format("clsNATFile.LoadNATHeader{0}{1}", vbCrLf, ex.ToString))
        End Try
    End Function

    ''' <summary>
    ''' Accepts "MON DD/HHMMZ" or "D MON HHMMZ". Tracing "DEC 06/0100Z": month becomes 12, the
    ''' remainder is "06/0100Z", timezone becomes "/0100Z" and day becomes 6. The result is 6
    ''' December at 01:00, with HHMM added as clock time and no zone conversion.
    ''' </summary>
    Private Function NatDate(ByVal strDate As String) As DateTime
        Dim dtm As DateTime
        Dim day As Integer
        Dim month As Integer
        Dim yr As Integer
        Dim timezone As String = String.Empty
        Dim hour As String
        Dim minute As String
        Dim SlashPos As Integer
        Dim strTmp As String = strDate

        Try
            strTmp = strDate.ToUpperInvariant.Trim

            Dim pos As Integer = strTmp.IndexOf(" ")
            Dim strMonth = Left(strTmp, pos).Trim

            ' A numeric first token means the day comes first, so the month is read from the three
            ' characters after the space.
            If IsNumeric(strMonth) Then
                'Format 6 DEC 1800Z
                day = CInt(strMonth)
                strMonth = Mid(strTmp, pos + 2, 3)
            End If
            Select Case strMonth
                Case "JAN"
                    month = 1
                Case "FEB"
                    month = 2
                Case "MAR"
                    month = 3
                Case "APR"
                    month = 4
                Case "MAY"
                    month = 5
                Case "JUN"
                    month = 6
                Case "JUL"
                    month = 7
                Case "AUG"
                    month = 8
                Case "SEP"
                    month = 9
                Case "OCT"
                    month = 10
                Case "NOV"
                    month = 11
                Case "DEC"
                    month = 12
                Case Else
                    month = 0
            End Select

            If month > 0 Then
                ' Drops the month name in the month-first form. In the day-first form the day is
                ' already known, so only the trailing time matters in what remains.
                strTmp = Mid(strTmp, 4)
                strTmp = strTmp.Trim
            Else
                Throw New Exception("NatDate - Måned = 0. Hvad skal der så ske?")
            End If

            If strTmp.EndsWith("Z") Then
                SlashPos = strTmp.IndexOf("/")
                ' With a slash, the time follows it and the part before it is the day. Without a
                ' slash in the day-first form, the time follows the last space.
                If SlashPos > 0 Then
                    timezone = strTmp.Substring(SlashPos)
                    strTmp = Left(strTmp, SlashPos)
                ElseIf day > 0 Then
                    timezone = strTmp.Substring(strTmp.LastIndexOf(" "))
                End If
            End If

            If day = 0 Then
                ' Val reads the leading digits, so "06" gives 6.
                day = CInt(Val(strTmp))
            End If
            ' The current year is used, shifted one year when the date is more than 200 days away.
            ' For example, a 6 December date read on 10 January lies about 330 days ahead, so it
            ' moves back a year. A day above 31 leaves dtm at the DateTime default.
            If day <= 31 Then
                yr = Year(Now)
                dtm = DateSerial(yr, month, day)
                Dim tmpDiff As Long = DateDiff(DateInterval.Day, Date.Now, dtm)
                If tmpDiff < -200 Then
                    dtm = dtm.AddYears(1)
                ElseIf tmpDiff > 200 Then
                    dtm = dtm.AddYears(-1)
                End If
            End If

            ' IsDate on a DateTime value is always true, so the time is always added. The leading
            ' "/" or space is removed first, then two hour digits and two minute digits are read.
            If IsDate(dtm) Then
                timezone = timezone.Remove(0, 1).Trim()
                hour = Left(timezone, 2)
                timezone = timezone.Remove(0, 2).Trim()
                minute = Left(timezone, 2)
                dtm = DateAdd(DateInterval.Hour, CInt(hour), dtm)
                dtm = DateAdd(DateInterval.Minute, CInt(minute), dtm)
            End If
            Return dtm
        Catch ex As Exception
            Throw New Exception(ex.ToString())
        End Try

    End Function


    ''' <summary>
    ''' SEPTEMBER is replaced before SEPT so that no stray letters remain, and MAY needs no
    ''' replacement.
    ''' </summary>
    Private Function CheckMonth(ByVal strToCheck As String) As String
        Try
            Dim tmp As String
            tmp = strToCheck

            tmp = tmp.ToUpperInvariant.Replace("JANUARY", "JAN")
            tmp = tmp.ToUpperInvariant.Replace("FEBRUARY", "FEB")
            tmp = tmp.ToUpperInvariant.Replace("MARCH", "MAR")
            tmp = tmp.ToUpperInvariant.Replace("APRIL", "APR")
            tmp = tmp.ToUpperInvariant.Replace("JUNE", "JUN")
            tmp = tmp.ToUpperInvariant.Replace("JULY", "JUL")
            tmp = tmp.ToUpperInvariant.Replace("AUGUST", "AUG")
            tmp = tmp.ToUpperInvariant.Replace("SEPTEMBER", "SEP")
            tmp = tmp.ToUpperInvariant.Replace("SEPT", "SEP")
            tmp = tmp.ToUpperInvariant.Replace("OCTOBER", "OCT")
            tmp = tmp.ToUpperInvariant.Replace("NOVEMBER", "NOV")
            tmp = tmp.ToUpperInvariant.Replace("DECEMBER", "DEC")

            ' The pattern matches any three letters with optional spaces and digits. A match
            ' without a space gets one after its third letter, for example "DEC06" becomes "DEC
            ' 06"; Replace changes every occurrence of the match.
            Dim SearchStr As String = "[A-Z]{3} *\d*"
            Dim i As Integer = 0
            Dim matches As MatchCollection
            Dim newStr As String
            matches = Regex.Matches(tmp, SearchStr)

            For i = 0 To matches.Count - 1
                If matches(i).Value.IndexOf(" ") < 0 Then
                    newStr = matches(i).Value.Insert(3, " ")
                    tmp = tmp.Replace(matches(i).Value, newStr)
                End If
            Next

            Return tmp
        Catch ex As Exception
            Throw New Exception(ex.ToString())
        End Try
    End Function
#End Region

End Class
