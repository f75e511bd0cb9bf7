' Reads the lines of PPSTemp\PPSPRPAX.pps under the PPS home path and returns them as trimmed
' strings, minus the lines that start with "0,0," and minus the last line that is kept. Load is
' the only public entry point. It relies on LoadStreamReader to open the file, and when the file
' is absent it returns Nothing instead of a list. A private routine parses coordinate strings with
' the current culture's decimal separator. Errors are rethrown wrapped in a new exception whose
' message starts with "PPSData".
Imports System.Globalization
Imports System.IO
Imports SelnoTix.Legacy
Public Class clsPriceCalcFile

    Public Function Load() As List(Of String)

        Dim som As StreamReader
        Dim pax As String
        Dim paxarray As List(Of String) = New List(Of String)


        Try
            'Beinhaltet alle Angaben zu den Abrechnungsflächen.
            som = LoadStreamReader(PPSFileSystem.GetHomepath & "\PPSTemp\" & "PPSPRPAX.pps")
            ' When the file does not exist, callers get Nothing rather than an empty list, so they
            ' must tell "no file" apart from "no lines".
            If som Is Nothing Then
                Return Nothing
            End If
            pax = som.ReadLine

            Do Until pax Is Nothing
                ' The test runs on the trimmed line, so leading blanks do not stop a "0,0," line
                ' from being excluded, and every kept line is stored trimmed.
                If Not pax.Trim.StartsWith("0,0,") Then 'letzte Zeile soll nicht angezeigt werden.
                    paxarray.Add(pax.Trim)
                End If

                pax = som.ReadLine
            Loop
            ' The last kept line is dropped after the loop. Input lines A, B and "0,0,9" therefore
            ' return only [A]. An empty file, or one made only of "0,0," lines, returns an empty
            ' list.
            If paxarray.Count > 0 Then
                paxarray.RemoveAt(paxarray.Count - 1)
            End If

            som.Close()
            som = Nothing
            Return paxarray
        Catch ex As Exception
            ' Any failure while reading, including one raised by the helper, is rethrown with the
            ' original exception attached as the inner exception.
            Throw New Exception("PPSData - clsStartData", ex)
        End Try

    End Function

    ''' <summary>
    ''' Returns Nothing when the file is missing. Otherwise it returns a reader over a read-only
    ''' stream that lets other readers open the file too, and the caller must close that reader.
    ''' </summary>
    Private Function LoadStreamReader(ByVal fileName As String) As StreamReader
        Dim s As FileStream
        Dim r As StreamReader

        Try
            s = Nothing
            r = Nothing
            If System.IO.File.Exists(fileName) Then
                s = New FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.Read)
                r = New StreamReader(s)
                Return r
            End If
            Return Nothing
        Catch ex As Exception
            Throw New Exception("PPSData - clsPriceCalcFile", ex)
        End Try
    End Function

    Private Sub SetADEPDESTALTStrings(ByVal ADEPLat As String, ByVal ADEPLon As String, ByVal DESTLat As String, ByVal DESTLon As String, ByVal ALT1Lat As String, ByVal ALT1Lon As String, ByVal ALT2Lat As String, ByVal ALT2Lon As String)
        Dim coordinate As Double
        Try
            'Punkte
            If ADEPLat <> "" Then
                ' Swapping "." for the current culture's decimal separator lets CDbl, which parses
                ' with the current culture, read "8.55" as 8.55 even where the separator is a
                ' comma. Empty strings are skipped, and any other text CDbl cannot convert throws
                ' and is rewrapped below.
                coordinate = CDbl(Replace(ADEPLat, ".", NumberFormatInfo.CurrentInfo.NumberDecimalSeparator))
            End If
            If ADEPLon <> "" Then
                coordinate = CDbl(Replace(ADEPLon, ".", NumberFormatInfo.CurrentInfo.NumberDecimalSeparator))
            End If
            If DESTLat <> "" Then
                coordinate = CDbl(Replace(DESTLat, ".", NumberFormatInfo.CurrentInfo.NumberDecimalSeparator))
            End If
            If DESTLon <> "" Then
                coordinate = CDbl(Replace(DESTLon, ".", NumberFormatInfo.CurrentInfo.NumberDecimalSeparator))
            End If
            If ALT1Lat <> "" Then
                coordinate = CDbl(Replace(ALT1Lat, ".", NumberFormatInfo.CurrentInfo.NumberDecimalSeparator))
            End If
            If ALT1Lon <> "" Then
                coordinate = CDbl(Replace(ALT1Lon, ".", NumberFormatInfo.CurrentInfo.NumberDecimalSeparator))
            End If
            If ALT2Lat <> "" Then
                coordinate = CDbl(Replace(ALT2Lat, ".", NumberFormatInfo.CurrentInfo.NumberDecimalSeparator))
            End If
            If ALT2Lon <> "" Then
                coordinate = CDbl(Replace(ALT2Lon, ".", NumberFormatInfo.CurrentInfo.NumberDecimalSeparator))
            End If
        Catch ex As Exception
            Throw New Exception("PPSData - clsStartData", ex)
        End Try
    End Sub

End Class
