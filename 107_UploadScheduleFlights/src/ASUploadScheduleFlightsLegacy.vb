Imports System.Globalization

' The import definition (ImportDef.xml beside the exe) and the rules that turn the fields of a
' schedule line into a flight. The flight, its list and the service's response are the
' legacy scheduled-flight service's types (SelnoTix.Foundation.ASWebServices) in this namespace.
Namespace Global.ASUploadScheduleFlightsLegacy

    ''' <summary>
    ''' ImportDef.xml: which schedule system wrote the file (ScheduleSystem "rmp" reads the newest
    ''' .rmp file of ImportFile's folder), the file, the field separator (SPACE, TAB or the
    ''' character itself), the PPS name the flights are uploaded for and one Line per field.
    ''' </summary>
    Public Class clsDefinition
        Public Property ScheduleSystem As String = String.Empty
        Public Property ImportFile As String = String.Empty
        Public Property Separator As String = ";"
        Public Property PPSName As String = String.Empty
        Public Property Lines As New List(Of clsLine)
    End Class

    ''' <summary>
    ''' One field of a schedule line: its name (ACFT, FLT, STD, ...), its 1-based position, the
    ''' format of a date or time (DD/MM/YYYY, HH:MM, ...), and text to remove from the value and to
    ''' replace in it.
    ''' </summary>
    Public Class clsLine
        Public Property Field As String
        Public Property Position As Integer
        Public Property Format As String = String.Empty
        Public Property Remove As String = String.Empty
        Public Property Replace As String = String.Empty
        Public Property ReplaceWith As String = String.Empty
    End Class

    Public Class CSchedUploader

        ''' <summary>
        ''' Texts empty, counts zero and times unset, so a field the definition leaves out is sent
        ''' empty.
        ''' </summary>
        Public Shared Sub SetFlightDefaultValues(ByVal flight As clsUploadFlight)
            With flight
                .PPSNAME = String.Empty : .RefNumber = String.Empty
                .ACFT = String.Empty : .FLT = String.Empty : .DEP = String.Empty : .DEST = String.Empty
                .ALT1 = String.Empty : .ALT2 = String.Empty : .FL = String.Empty
                .CMD = String.Empty : .COP = String.Empty : .ACM = String.Empty : .ACM2 = String.Empty
                .CA1 = String.Empty : .CA2 = String.Empty : .CA3 = String.Empty
                .CA4 = String.Empty : .CA5 = String.Empty : .CA6 = String.Empty
                .PAX = 0 : .MALE = 0 : .FEMALE = 0 : .CHILD = 0 : .INFANT = 0 : .CARGO = 0
                .STD = Date.MinValue : .STA = Date.MinValue
            End With
        End Sub

        ''' <summary>
        ''' The value trimmed, the line's Remove text taken out and its Replace text replaced by
        ''' ReplaceWith.
        ''' </summary>
        Public Shared Function Remove_Replace(ByVal value As String, ByVal line As clsLine) As String
            Dim result As String = value.Trim()
            If Not String.IsNullOrEmpty(line.Remove) Then result = result.Replace(line.Remove, String.Empty)
            If Not String.IsNullOrEmpty(line.Replace) Then result = result.Replace(line.Replace, If(line.ReplaceWith, String.Empty))
            Return result
        End Function

        ''' <summary>
        ''' Reads the value by the positions of the format's parts (YYYY, YY, MM, DD, HH, MM, SS)
        ''' and sets them in current; parts the format lacks keep current's. MM after HH is the
        ''' minute, else the month; YY is a year of the 2000s. "DD/MM/YYYY" with "13/12/2010" sets
        ''' the date, "HH:MM" with "13:26" the time of day.
        ''' </summary>
        Public Shared Function GetDateTime(ByVal format As String, ByVal value As String, ByVal current As Date) As Date
            Dim year = current.Year, month = current.Month, day = current.Day
            Dim hour = current.Hour, minute = current.Minute, second = current.Second
            Dim format2 = format.ToUpperInvariant()
            Dim afterHour As Boolean = False
            Dim i As Integer = 0
            While i < format2.Length
                Dim token = New String(format2(i), 1)
                While i + token.Length < format2.Length AndAlso format2(i + token.Length) = format2(i)
                    token &= format2(i)
                End While
                Dim part As Integer
                Dim isNumber = "YMDHS".Contains(token(0)) AndAlso Integer.TryParse(value.Substring(i, token.Length), NumberStyles.None, CultureInfo.InvariantCulture, part)
                If "YMDHS".Contains(token(0)) AndAlso Not isNumber Then
                    Throw New FormatException(String.Format("'{0}' does not fit the format '{1}'.", value, format))
                End If
                Select Case token
                    Case "YYYY" : year = part
                    Case "YY" : year = 2000 + part
                    Case "DD" : day = part
                    Case "HH" : hour = part : afterHour = True
                    Case "SS" : second = part
                    Case "MM"
                        If afterHour Then minute = part Else month = part
                End Select
                i += token.Length
            End While
            Return New Date(year, month, day, hour, minute, second)
        End Function

    End Class

End Namespace
