''' <summary>
''' Builds one route from a fixed-width stored-route record, or starts empty through the
''' parameterless constructor. The 1900 and 2999 date defaults apply only in that empty case,
''' because parsing a record always overwrites every date.
''' </summary>
Public Class clsStoredRoute

    Public Property Id As Guid
    Public Property Name As String
    Public Property Adep As String
    Public Property Dest As String
    Public Property Alt1 As String = ""
    Public Property Alt1FL As String = ""
    Public Property Alt2 As String = ""
    Public Property Alt2FL As String = ""

    Private pRoute As String = ""
    Private pUniqueRoute As String = ""
    Public Property Route As String
        Get
            Return pRoute
        End Get
        Set(value As String)
            pRoute = value
            pUniqueRoute = ""
        End Set
    End Property
    Public ReadOnly Property UniqueRoute As String
        Get
            ' Computed on first read and kept until Route is set again. GetUniqueRoute never returns "" (an
            ' empty Route gives " "), so it is not recomputed on later reads.
            If pUniqueRoute = "" Then pUniqueRoute = GetUniqueRoute()
            Return pUniqueRoute
        End Get
    End Property

    Public Property Distance As Double
    Public Property FL As String = ""
    Public Property RouteType As String = ""
    Public Property CompanyRoute As Boolean = False
    Public Property DOLF As Date
    Public Property DOW As String = ""
    Public Property Failed As Boolean
    Public Property MinFL As String = ""
    Public Property MaxFL As String = ""
    Public Property OprValidFrom As Date = New Date(1900, 1, 1)
    Public Property OprValidTo As Date = New Date(2999, 12, 31)
    Public Property PPSName As String = ""
    Public Property Remarks As String = ""
    Public Property RouteVariant As String = ""
    Public Property Selected As Boolean
    Public Property ValidateError As String = ""
    Public Property ValidForNAVCycle As String = ""
    Public Property ValidFrom As Date = New Date(1900, 1, 1)
    Public Property ValidTo As Date = New Date(2999, 12, 31)
    Public Property Time As Integer
    Public ReadOnly Property TimeString As String
        Get
            ' Time is in minutes and wraps at 24 hours: 90 gives "01:30", 1500 gives "01:00", -30
            ' gives "23:30".
            Dim vTime As Date = New Date(2000, 1, 1)
            vTime = vTime.AddMinutes(Time)
            Return vTime.ToString("HH:mm")

        End Get
    End Property
    Public Property OFC As Decimal
    Public Property Fuel As Integer
    Public Property Cost As Decimal


    Public Property Source As String
    Public Property RouteUniqueId As String = ""
    Public Property SIDIdent As String = ""
    Public Property STARIdent As String = ""
    Public Property LastUsedDate As Date
    ' Id of the optimized route that this route came from (ASRoute's optimized-route generator), 0 for any other route.
    Public Property OptimizedRouteId As Integer
    Public Property UseSpecifiedATCRoutingForFiling As Boolean?

    Public Sub New()

    End Sub

    'From Stored Route:
    '
    'Adep       1..5    5   PPSStoredRoute.Substring(0, 5).Trim
    'Dest       6..10   5   PPSStoredRoute.Substring(5, 5).Trim
    'RouteName 11..25  15   PPSStoredRoute.Substring(10, 15).Trim
    'FL        26..30   5   PPSStoredRoute.Substring(25, 5).Trim
    'Alt1      31..35   5   PPSStoredRoute.Substring(30, 5).Trim
    'Alt1FL    36..40   5   PPSStoredRoute.Substring(35, 5).Trim
    'Alt2      41..45   5   PPSStoredRoute.Substring(40, 5).Trim
    'Alt2FL    46..50   5   PPSStoredRoute.Substring(45, 5).Trim
    'Remarks   51..80  30   PPSStoredRoute.Substring(50, 30).Trim
    'minFL     81..85   5   PPSStoredRoute.Substring(80, 5).Trim
    'MaxFL     86..90   5   PPSStoredRoute.Substring(85, 5).Trim
    'DoW       91..100 10   PPSStoredRoute.Substring(90, 10).Trim
    'DOLF    101..110 10   PPSStoredRoute.Substring(100, 10).Trim
    'From    111..120 10   PPSStoredRoute.Substring(110, 10).Trim    '!! Validity From (ForCycle) provided within stored route !!
    'To      121..130 10   PPSStoredRoute.Substring(120, 10).Trim    '!! Validity To (ForCycle) provided within stored route !!
    'ForCycle 131..140 10  PPSStoredRoute.Substring(130, 10).Trim
    'Operational From 141..150 10  PPSStoredRoute.Substring(140, 10).Trim
    'Operational To 151..160 10  PPSStoredRoute.Substring(150, 10).Trim
    'Distance 161..165 5  PPSStoredRoute.Substring(160, 5).Trim
    'Failed   166       1  PPSStoredRoute.Substring(165, 1).Trim
    'Route 301..xxx       PPSStoredRoute.Substring(300).Trim
    Public Sub New(PPSStoredRoute As String)
        ' Any parse failure comes back as a plain Exception whose message is the original
        ' exception text.
        Initialize(PPSStoredRoute)
    End Sub

    ''' <summary>
    ''' The record must be at least 300 characters long, or Substring(300) throws. With exactly 300
    ''' characters Route is "".
    ''' </summary>
    Private Sub Initialize(PPSStoredRoute As String)
        Try
            Dim dateString As String
            Dim validFromString As String
            Dim validToString As String
            Dim oprValidFromString As String
            Dim oprValidToString As String
            Dim distanceString As String

            Adep = PPSStoredRoute.Substring(0, 5).Trim
            Dest = PPSStoredRoute.Substring(5, 5).Trim

            Dim pvname As String = PPSStoredRoute.Substring(10, 15).TrimEnd
            If pvname Is Nothing Then
                Name = ""
            Else

                ' Only trailing blanks are trimmed before splitting, so a blank name keeps the
                ' type and variant in place.
                ' "ABCDEFGHIJKL" gives Name "ABCDEFGHIJ", RouteType "K" and RouteVariant "L".
                ' Characters 13 to 15 are never read.
                If pvname.Length >= 10 Then
                    'Name should only consists of 10 characters
                    Name = pvname.Substring(0, 10).Trim

                    'Set only Route Type if of length 11:
                    If pvname.Length >= 11 Then
                        RouteType = pvname.Substring(10, 1)
                    End If

                    'Set Route Variant (length = 12):
                    If pvname.Length >= 12 Then
                        RouteVariant = pvname.Substring(11, 1)
                    End If

                Else
                    Name = pvname.Trim
                End If
            End If

            FL = PPSStoredRoute.Substring(25, 5).Trim              '5
            Alt1 = PPSStoredRoute.Substring(30, 5).Trim            '5
            Alt1FL = PPSStoredRoute.Substring(35, 5).Trim          '5
            Alt2 = PPSStoredRoute.Substring(40, 5).Trim            '5
            Alt2FL = PPSStoredRoute.Substring(45, 5).Trim          '5
            Remarks = PPSStoredRoute.Substring(50, 30).Trim        '30

            MinFL = PPSStoredRoute.Substring(80, 5).Trim           '5
            MaxFL = PPSStoredRoute.Substring(85, 5).Trim           '5
            DOW = PPSStoredRoute.Substring(90, 10).Trim            '10
            ' Company route file (ASRoute): unique id at 168..203, "use specified ATC routing" flag at 205,
            ' SID at 207..214 and STAR at 216..223.
            RouteUniqueId = PPSStoredRoute.Substring(167, 36).Trim
            Dim filingFlag As String = PPSStoredRoute.Substring(204, 1).Trim
            If filingFlag <> "" Then UseSpecifiedATCRoutingForFiling = (filingFlag = "1")
            SIDIdent = PPSStoredRoute.Substring(206, 8).Trim
            STARIdent = PPSStoredRoute.Substring(215, 8).Trim

            'DOLF:
            dateString = PPSStoredRoute.Substring(100, 10).Trim
            ' DOLF and both From dates fall back to Date.MinValue on empty or bad input. Both To
            ' dates fall back to Date.MaxValue.
            If dateString = "" Then
                'If error then DOLF value must be set to N/A during sorting
                DOLF = Date.MinValue
            ElseIf IsNumeric(dateString) Then

                'Value can be '20171029' or '171001' !!!
                '------------------
                If dateString.Length = 8 Then
                    Try
                        ' Eight digits are read as yyyyMMdd: "20171029" gives 29 Oct 2017. An
                        ' impossible month or day throws, and the catch maps it to Date.MinValue.
                        DOLF = New Date(CInt(dateString.Substring(0, 4)), CInt(dateString.Substring(4, 2)), CInt(dateString.Substring(6, 2)))
                    Catch ex As Exception
                        DOLF = Date.MinValue
                    End Try
                ElseIf dateString.Length = 6 Then
                    Try
                        ' Six digits are read as yyMMdd and always placed in 2000-2099: "171001"
                        ' gives 1 Oct 2017.
                        DOLF = New Date(CInt("20" & dateString.Substring(0, 2)), CInt(dateString.Substring(2, 2)), CInt(dateString.Substring(4, 2)))
                    Catch ex As Exception
                        DOLF = Date.MinValue
                    End Try
                Else
                    'Invalid format:
                    DOLF = Date.MinValue
                End If
            Else
                'Error:
                DOLF = Date.MinValue
            End If

            validFromString = PPSStoredRoute.Substring(110, 10).Trim              'From PPS-File: 171130
            If validFromString = "" Then
                'If error then ValidFrom value must be set to N/A during sorting:
                ValidFrom = Date.MinValue
            ElseIf IsNumeric(validFromString) Then
                'Value can be '20170401' or '170401' !!!
                If validFromString.Length = 8 Then          'From DB !
                    Try
                        ' The substrings are passed straight to the Date constructor and converted
                        ' to Integer implicitly. A bad month or day throws and is caught below.
                        ValidFrom = New Date(validFromString.Substring(0, 4), validFromString.Substring(4, 2), validFromString.Substring(6, 2))
                    Catch ex As Exception
                        ValidFrom = Date.MinValue
                    End Try
                ElseIf validFromString.Length = 6 Then      'From PPS-File
                    Try
                        ValidFrom = New Date("20" & validFromString.Substring(0, 2), validFromString.Substring(2, 2), validFromString.Substring(4, 2))
                    Catch ex As Exception
                        ValidFrom = Date.MinValue
                    End Try
                Else
                    'Invalid format:
                    ValidFrom = Date.MinValue
                End If
            Else
                'Error:
                ValidFrom = Date.MinValue
            End If

            validToString = PPSStoredRoute.Substring(120, 10).Trim
            ' An empty or unreadable end date leaves the range open by using Date.MaxValue.
            If validToString = "" Then
                'If error then ValidTo value must be set to N/A during sorting
                ValidTo = Date.MaxValue
            ElseIf IsNumeric(validToString) Then
                'Value can be '20180331' or '180331' !!!
                If validToString.Length = 8 Then
                    Try
                        ValidTo = New Date(validToString.Substring(0, 4), validToString.Substring(4, 2), validToString.Substring(6, 2))
                    Catch ex As Exception
                        ValidTo = Date.MaxValue
                    End Try
                ElseIf validToString.Length = 6 Then      'From PPS-File
                    Try
                        ValidTo = New Date("20" & validToString.Substring(0, 2), validToString.Substring(2, 2), validToString.Substring(4, 2))
                    Catch ex As Exception
                        ValidTo = Date.MaxValue
                    End Try
                Else
                    'Invalid format:
                    ValidTo = Date.MaxValue
                End If
            Else
                'Error:
                ValidTo = Date.MaxValue
            End If

            ' Kept as the raw trimmed text; no date parsing is done on this field.
            ValidForNAVCycle = PPSStoredRoute.Substring(130, 10).Trim      '10
            oprValidFromString = PPSStoredRoute.Substring(140, 10).Trim
            If oprValidFromString = "" Then
                'If error then OprValidFrom value must be set to N/A during sorting !!! So use very early date!!!
                OprValidFrom = Date.MinValue
            ElseIf IsNumeric(oprValidFromString) Then
                'Value can be '20170401' or '170401' !!!
                If oprValidFromString.Length = 8 Then
                    Try
                        OprValidFrom = New Date(oprValidFromString.Substring(0, 4), oprValidFromString.Substring(4, 2), oprValidFromString.Substring(6, 2))
                    Catch ex As Exception
                        OprValidFrom = Date.MinValue
                    End Try
                ElseIf oprValidFromString.Length = 6 Then      'From PPS-File
                    Try
                        OprValidFrom = New Date("20" & oprValidFromString.Substring(0, 2), oprValidFromString.Substring(2, 2), oprValidFromString.Substring(4, 2))
                    Catch ex As Exception
                        OprValidFrom = Date.MinValue
                    End Try
                Else
                    'Invalid format:
                    OprValidFrom = Date.MinValue
                End If
            Else
                'Error:
                OprValidFrom = Date.MinValue
            End If

            oprValidToString = PPSStoredRoute.Substring(150, 10).Trim
            If oprValidToString = "" Then
                'If value empty then OprValidTo value must be set to very late date
                OprValidTo = Date.MaxValue
            ElseIf IsNumeric(oprValidToString) Then
                If oprValidToString.Length = 8 Then
                    Try
                        OprValidTo = New Date(oprValidToString.Substring(0, 4), oprValidToString.Substring(4, 2), oprValidToString.Substring(6, 2))
                    Catch ex As Exception
                        OprValidTo = Date.MaxValue
                    End Try
                ElseIf oprValidToString.Length = 6 Then
                    Try
                        OprValidTo = New Date("20" & oprValidToString.Substring(0, 2), oprValidToString.Substring(2, 2), oprValidToString.Substring(4, 2))
                    Catch ex As Exception
                        OprValidTo = Date.MaxValue
                    End Try
                Else
                    'Invalid format:
                    OprValidTo = Date.MaxValue
                End If
            Else
                'Error:
                OprValidTo = Date.MaxValue
            End If

            distanceString = PPSStoredRoute.Substring(160, 5).Trim
            If distanceString = "" Then
                Distance = 0
            ElseIf IsNumeric(distanceString) Then
                ' CInt rounds fractional text, for example "12.6" gives 13. Non-numeric text
                ' leaves Distance at 0.
                Distance = CInt(distanceString)
            Else
                Distance = 0
            End If

            ' Only "1" sets Failed. Blank or "0" clear it, and any other character leaves it
            ' unchanged, which is False on a fresh instance.
            If PPSStoredRoute.Substring(165, 1).Trim = "" Then
                Failed = False
            ElseIf PPSStoredRoute.Substring(165, 1).Trim = "1" Then
                Failed = True
            ElseIf PPSStoredRoute.Substring(165, 1).Trim = "0" Then
                Failed = False
            End If

            ' Columns 167 to 300 are skipped. The route text starts at column 301.
            Route = PPSStoredRoute.Substring(300).Trim
            ValidateError = ""

        Catch ex As Exception
            ' The original exception type is not kept, only its text.
            Throw New Exception(ex.ToString)
        End Try
    End Sub

    Private Function GetUniqueRoute() As String
        Dim vRStringAlt As String = pRoute
        Dim vUniqueRoute As New System.Text.StringBuilder
        Dim vPrevVpt As String = String.Empty
        Dim vLastFromArray As String = ""


        Try
            ' N0430F350 270 E
            'N0433F350 284 
            'N0451F350 286 V473 SIT V473 BLS V473 JO V473 ASELI P600 PELUS8K

            vRStringAlt = System.Text.RegularExpressions.Regex.Replace(pRoute, "[N|M|K]\d{3,4}\s?(([F|S]\d{3,4})|(VFR))", "")

            ' Split with no arguments breaks on whitespace. Runs of blanks give empty entries,
            ' which the loop skips.
            Dim vArr() As String = vRStringAlt.Split
            For Each vVpt As String In vArr

                If vVpt <> "" Then

                    'Vorige waypoint schrijven naar vUniqueRoute en current waypoint onthouden in vPrevVpt:
                    '------------------------------------------------------------------------------------
                    If vLastFromArray <> "" And vPrevVpt <> "" AndAlso (vPrevVpt = "DCT" Or vVpt <> vPrevVpt) Then
                        vUniqueRoute.AppendFormat("{0} ", vPrevVpt)
                    End If
                    ' A token equal to the one two places back drops that earlier token and the
                    ' one between them. "V473 SIT V473 BLS" gives "V473 BLS". A repeated DCT is
                    ' kept, so "P DCT Q DCT R" stays unchanged.
                    If vVpt = vPrevVpt Then
                        If vVpt = "DCT" Then
                            vPrevVpt = vLastFromArray
                        Else
                            vPrevVpt = ""
                        End If
                    Else
                        vPrevVpt = vLastFromArray
                    End If
                    vLastFromArray = vVpt
                End If
            Next

            ' Flushes the two delayed tokens. With fewer than two tokens the result starts with a
            ' space: "" gives " " and "A" gives " A".
            vUniqueRoute.AppendFormat("{0} ", vPrevVpt)
            vUniqueRoute.Append(vLastFromArray)

            Return vUniqueRoute.ToString


        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try

    End Function


End Class
