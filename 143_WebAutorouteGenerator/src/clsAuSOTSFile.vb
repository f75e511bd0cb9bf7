' Splits a text file into track messages, each starting at a "(TDM TRK" marker found regardless of
' letter case, and builds one clsAUSOTSData from each piece. The slST variable records the current
' step, so a wrapped exception names where loading failed.
Imports SelnoTix.Legacy.NavItems
Imports System.IO

Public Class clsAUSOTSFile
    ''' <summary>
    ''' A missing or empty file yields an empty list rather than an error, while a name without a
    ''' backslash is rejected.
    ''' </summary>
    Public Function Load(ByVal Filename As String) As List(Of clsAUSOTSData)
        Dim ss As String
        Dim sl As String
        Dim AUSOTSList As New List(Of clsAUSOTSData)
        Dim slST As String = ""
        Try
            slST = "Setting AUSOTSFileName"
            sl = Filename
            If sl.IndexOf("\", StringComparison.Ordinal) < 0 Then
                Throw New Exception("Error in AUSOTS filename - the filename must be the full path to the AUSOTS file.")
            End If
            slST = "Loading AUSOTSFileName: " & sl
            If File.Exists(sl) Then
                ss = File.ReadAllText(sl)
            End If
            If ss Is Nothing OrElse ss = "" Then
                slST = "AUSOTSFile is empty"
                Return AUSOTSList
            End If
            slST = "Finding StartPos (TDM TRK)"
            Dim nAUSOTSStartPos As Integer = ss.ToUpperInvariant.IndexOf("(TDM TRK", StringComparison.Ordinal)
            Do Until nAUSOTSStartPos < 0
                slST = "Finding Length"
                Dim nAUSOTSLength As Integer
                ' Length is the distance to the next marker, so markers at 10 and 50 give a
                ' 40-character piece. For the last marker IndexOf returns -1, the length is
                ' negative, and the rest of the text is taken.
                nAUSOTSLength = ss.ToUpperInvariant.IndexOf("(TDM TRK", nAUSOTSStartPos + 1, StringComparison.Ordinal) - nAUSOTSStartPos
                Dim fltSt As String
                If nAUSOTSLength > 0 Then
                    fltSt = ss.Substring(nAUSOTSStartPos, nAUSOTSLength).Trim()
                Else
                    fltSt = ss.Substring(nAUSOTSStartPos).Trim()
                End If
                If fltSt.Trim() <> "" And fltSt.Length > 2 Then
                    slST = "Creating New clsAUSOTSData from st (" & fltSt & ")"
                    Dim AUSOTS = New clsAUSOTSData(fltSt)
                    slST = "Adding AUSOTS to AUSOTSList"
                    AUSOTSList.Add(AUSOTS)
                End If
                ' Searching from one past the current start finds the next marker, and -1 ends the
                ' loop.
                nAUSOTSStartPos = ss.ToUpperInvariant.IndexOf("(TDM TRK", nAUSOTSStartPos + 1)
            Loop
            Return AUSOTSList
        Catch ex As Exception
            Throw New Exception("PPSData - clsAUSOTSFile" & vbNewLine & slST, ex)
        End Try
    End Function
End Class
