''' <summary>
''' Reports the state of gridded wind data in the configured met directory, and the signed-in user's
''' name, as display strings; it also holds shared status texts and a shared process dictionary.
''' GetGridWindsStatusText asks GetLatestGridWindDate for the newest wind time. That method lists
''' the d*.dmi files and passes their names to the overload that decodes a timestamp from each name.
''' Failures in the directory scan or in decoding a name are swallowed, so callers get the fallback
''' text or DateTime.MinValue instead of an exception.
''' </summary>
Public Class ControlPanelShared
    Public Shared ProcessList As New Dictionary(Of String, Process)
    Public Shared NetworkstatusOnlineText As String = "Network status: Online"
    Public Shared NetworkstatusNotOnlineText As String = "Network status: Not online"
    Public Shared NoGridWindsText As String = "No grid winds available"
    Public Shared PPSNotFoundText As String = "PPS Not found"
    Public Shared NoPPSNameText As String = "PPS: NOT VALID"

    Public Shared Function GetGridWindsStatusText() As String
        GetGridWindsStatusText = NoGridWindsText
        Try
            If New System.IO.DirectoryInfo(PPS2CBSettings.MetDir).GetFiles("d*.dmi").Length > 0 Then
                Dim DLatest As DateTime = GetLatestGridWindDate()
                ' A validity time is shown only when the newest decoded hour is later than 24
                ' hours before UTC now; otherwise NoGridWindsText stays as the result.
                If (DLatest > DateTime.UtcNow.AddDays(-1)) Then
                    GetGridWindsStatusText = "Grid winds valid to: " + DLatest.ToString("yyyy-MMM-dd HH:mm").ToUpper + " UTC"
                End If
            End If
        Catch
        End Try
    End Function

    ''' <summary>
    ''' With no matching files, or when the scan or decoding throws, this returns the default
    ''' DateTime (MinValue), which the status check then treats as too old.
    ''' </summary>
    Public Shared Function GetLatestGridWindDate() As DateTime
        Try
            With New System.IO.DirectoryInfo(PPS2CBSettings.MetDir)
                If .GetFiles("d*.dmi").Length > 0 Then
                    Dim windFileNames As New List(Of String)
                    For Each file In .GetFiles("d*.dmi")
                        windFileNames.Add(file.Name)
                    Next
                    Return GetLatestGridWindDate(windFileNames)
                End If
            End With
        Catch
        End Try
    End Function

    Public Shared Function GetLatestGridWindDate(ByVal fileNames As IEnumerable(Of String)) As DateTime
        Dim dt As DateTime
        Dim dLatest As DateTime
        For Each file In fileNames
            ' Twelve-character names carry a one-character year code at index 1, then two digits
            ' each for month, day and hour; a code of 3 gives 2013, 9 gives 2009, and a letter
            ' counts from A as 2010, so C gives 2012.
            If file.Length = 12 Then
                If IsNumeric(file.Substring(1, 1)) Then
                    If file.Substring(1).StartsWith("9") Then
                        dt = New DateTime(2009, CInt(file.Substring(2, 2)), CInt(file.Substring(4, 2)), CInt(file.Substring(6, 2)), 0, 0)
                    Else
                        dt = New DateTime(2010 + CInt(file.Substring(1, 1)), CInt(file.Substring(2, 2)), CInt(file.Substring(4, 2)), CInt(file.Substring(6, 2)), 0, 0)
                    End If
                Else
                    Dim j As Integer = Asc(file.Substring(1, 1).ToUpper) - 65
                    dt = New DateTime(2010 + j, CInt(file.Substring(2, 2)), CInt(file.Substring(4, 2)), CInt(file.Substring(6, 2)), 0, 0)
                End If
            ElseIf file.Length = 15 Then
                ' Fifteen-character names hold the full four-digit year at index 1, followed by
                ' month, day and hour.
                dt = New DateTime(CInt(file.Substring(1, 4)), CInt(file.Substring(5, 2)), CInt(file.Substring(7, 2)), CInt(file.Substring(9, 2)), 0, 0)
            End If
            ' A name of any other length leaves dt at its previous value, so it cannot raise the
            ' maximum; an empty list returns MinValue, and non-numeric fields make CInt or
            ' DateTime throw out of this overload.
            If dt > dLatest Then dLatest = dt
        Next
        Return dLatest
    End Function

    Public Shared Function GetCBCredentialsStatusText(User As ASInterfaces.UserInterfaces.IUser) As String
        Dim CBstatus As String = ""
        Try
            ' Any failure reading the name, including a Nothing User, leaves the result as an
            ' empty string instead of throwing.
            CBstatus = "CB Username: " & User.UserName.UserName
        Catch
        End Try

        Return CBstatus
    End Function

End Class
