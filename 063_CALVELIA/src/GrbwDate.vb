''' <summary>
''' Works out forecast file times as "yyMMddHH" strings and builds file names from them.
''' </summary>
Public Class GrbwDate

#Region "public properties and variables"
#Region "public functions"
    ''' <summary>
    ''' Find the DMI time file string name - yy.mm.dd.HH which can be derived from the current DateTime.Ticks
    ''' for a given DateTime (Date + hours [00,12,18]). Example DMI time file name "99.12.30.18"
    ''' </summary>
    ''' <param name="currentDT">The system date time + 1 hour [currentwdt is now + 1 hour ]</param>
    ''' <param name="interpolate">If true the number of hours between the base time and top time is divided 
    ''' (time in interval/hour interval) and the last interval is interpolated otherwise the lower time is used</param>
    ''' <returns>A list of DMI time file(s). 1) a given DMI time if the former DMI time >= (currentwdt - base time)hours or
    ''' 2) a given DMI time (base) and a given DMI time (top)  if currentwdt is inbetween the given DMI times</returns>
    ''' <remarks></remarks>
    Public Shared Function FindDmiFileTimes(ByVal currentDT As DateTime, _
                                              ByVal interpolate As Boolean) As List(Of String)
        ' Steps through 6-hour times from midnight of currentDT's date. Because currentDT is never
        ' before its own midnight, a match is found by hour 24 at the latest and the list is never
        ' empty.
        Dim ResultList As New List(Of String)
        Dim baseFileTime As DateTime 'baseFileTime is the time of the lower grib file (fx 00:00 or 06:00 or 12:00 ...)
        Dim lowerTime As DateTime ' Grib Files are identified by the parameter yymmdd.hh. lowerTime is the corresponding DateTime for this parameter.
        Try
            ' round the currentdate to remove the seconds ( if below 30 seconds then leave the number of minutes alone otherwise add 1 minute)
            currentDT = RoundTimeToNearestMinute(currentDT)
            For i As Integer = 0 To 60 Step 6 '[i incremeted with 6 hours per step]
                'find the Dmi file with the Dmi time closest to the currentwdt (currentwdt - basefileTime is always < 6 hours,
                'and a grib file exists with this time) or currentwdt is inbetween two grib files with 6 hours interval. If so there
                'could also be a grib file betwen these two. But again if so the difference between currentwdt and the daytime of the
                'next or the prior grib file is always a multiple of 6 hours. Thats why I have to subtract 6 hours from the current hour
                '(= currentwdt - basefileTime - the integer times 6 hours)
                baseFileTime = currentDT.Date.AddHours(i)
                'if base time = nowTime then we have a ggrib file with the exact time of the current time [currentwdt+1 hour] and no interpolation
                lowerTime = baseFileTime.AddHours(-6)
                ' An exact hit returns one time even when interpolate is True.
                If baseFileTime = currentDT Then
                    ResultList.Add(baseFileTime.ToString("yyMMddHH"))
                    Exit For
                ElseIf baseFileTime > currentDT Then
                    'current time > baseTime - 6 hours - interpolate or select closest - load two files
                    If interpolate = True Then
                        ' The lower time comes first because GetFileNames treats index 0 as base
                        ' and 1 as top, e.g. 14:20 gives the 12 and 18 times.
                        ResultList.Add(lowerTime.ToString("yyMMddHH"))
                        ResultList.Add(baseFileTime.ToString("yyMMddHH"))
                    Else
                        'Interpolated time not used - use the closest file to now [currentwdt].(+/- 3 hours dif max)
                        If currentDT.Subtract(lowerTime) < baseFileTime.Subtract(currentDT) Then
                            ResultList.Add(lowerTime.ToString("yyMMddHH"))
                        Else
                            ResultList.Add(baseFileTime.ToString("yyMMddHH"))
                        End If
                    End If
                    Exit For
                End If

            Next
        Catch ex As Exception
            ' The original exception survives only as the message text.
            Throw New Exception(ex.ToString)
        End Try

        Return ResultList
    End Function
    ''' <summary>
    ''' Rounds a time to the nearest minute - if 30 seconds or more then increment the minute with one
    ''' </summary>
    ''' <param name="InputDate">A date in minutes and seconds</param>
    ''' <returns>The date in minutes with the remainder in seconds subtracted</returns>
    ''' <remarks>If 30 seconds or more then increment the minutes with 1 and set the seconds to 0</remarks>
    Public Shared Function RoundTimeToNearestMinute(ByVal InputDate As DateTime) As DateTime
        ' The constructor drops seconds, milliseconds and Kind (the result is Unspecified).
        ' Example: 10:15:30 gives 10:16, and 10:15:29.9 gives 10:15.
        Dim result As New DateTime(InputDate.Year, InputDate.Month, InputDate.Day, InputDate.Hour, InputDate.Minute, 0)
        If InputDate.Subtract(result).TotalSeconds >= 30 Then
            Return result.AddMinutes(1)
        Else
            Return result
        End If

    End Function

    ''' <summary>
    ''' Build up the file path
    ''' </summary>
    ''' <param name="fileTime">A date converted to string and used for the path{yymmddhh}, fx 07120212</param>
    ''' <param name="filesDir">The root directory for the grib (dmi) files</param>
    ''' <returns>A string containg the complete path for the grib (dmi) file</returns>
    ''' <remarks>The javascript version joins fileTime with the string '.D' to form a complete
    ''' file name like fx ../model_updates/07123012.D</remarks>
    Public Shared Function GetDmiFileName(ByVal fileTime As String, ByVal filesDir As String) As String
        ' Takes characters 1-7, so "07120212" gives "D7120212.DMI". A fileTime shorter than 8
        ' characters throws ArgumentOutOfRangeException. No directory is added.
        Dim targetfile As String = String.Empty
        targetfile = "D" & fileTime.Substring(1, 7) & ".DMI"
        Return targetfile
    End Function
#End Region
#End Region
End Class
