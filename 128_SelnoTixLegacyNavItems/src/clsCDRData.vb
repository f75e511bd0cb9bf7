' Holds an availability record linking a route id to from and to points: level limits, category,
' validity dates and one raw availability string per weekday. Each weekday property turns its
' string into a clsAvailability for today's date when first read, and then caches it. GetState
' reads the string for the weekday of a given time and reports a state code found in a 40-minute
' window around that time. ApplyCRAM writes a CRAM period into one or two weekday objects. Clone
' rebuilds a copy from the raw strings, not from the cached objects.
Imports Availability
#Region "TRA/ROUT"

''' <summary>
''' Summary description for clsCDRData.
''' </summary>
Public Class clsCDRData

#Region "Properties"

    Property Air_Route_Id As String
    Property From_Point_Id As String
    Property To_Point_Id As String
    Property WEF As Date
    Property WEFTime As String
    Property UNT As Date
    Property UNTTime As String
    Property Min As Integer
    Property Max As Integer
    Property Prior_Seq As Integer
    Private pCDR_Cat As String
    Public Property CDR_Cat() As String
        Get
            Return pCDR_Cat
        End Get
        Set(ByVal Value As String)
            pCDR_Cat = Value
            ' CDR_Cat is text, but it is compared with numbers, so VB converts it to a number
            ' first. "1" and "1.0" both give CDR1, and text that is not a number throws.
            ' Setting CDR_Cat always overwrites DefaultAvail.
            Select Case pCDR_Cat
                Case 1 : DefaultAvail = AvailType.CDR1
                Case 2 : DefaultAvail = AvailType.CDR2
                Case 3 : DefaultAvail = AvailType.CDR3
                Case Else : DefaultAvail = AvailType.NOTCDR
            End Select
        End Set
    End Property
    Property FS As String
    Property DefaultAvail As Availability.AvailType
    Property Availability As Availability.clsAvailability
    Private pOutsideValPeriod As Boolean = False
    Property Dato As Date
    Private pMonday As Availability.clsAvailability
    Private pTuesday As Availability.clsAvailability
    Private pWednesday As Availability.clsAvailability
    Private pThursday As Availability.clsAvailability
    Private pFriday As Availability.clsAvailability
    Private pSaturday As Availability.clsAvailability
    Private pSunday As Availability.clsAvailability
    ''' <summary>
    ''' Raw weekday strings from the constructor. Each is read only when its weekday object is first
    ''' built, and again by Clone.
    ''' </summary>
    Private pstrMonday As String
    Private pstrTuesday As String
    Private pstrWednesday As String
    Private pstrThursday As String
    Private pstrFriday As String
    Private pstrSaturday As String
    Private pstrSunday As String

    Public Property Monday() As Availability.clsAvailability
        Get
            ' Built on first read with a period from today's midnight to the next, whatever
            ' weekday this property stands for, and then reused, so Date.Today is fixed at that
            ' first read. A value given to the setter takes its place, and the raw string is then
            ' ignored.
            If pMonday Is Nothing Then
                pMonday = New Availability.clsAvailability(Date.Today, Date.Today.AddHours(24), pstrMonday)
            End If
            Return pMonday
        End Get
        Set(ByVal Value As Availability.clsAvailability)
            pMonday = Value
        End Set
    End Property

    Public Property Tuesday() As Availability.clsAvailability
        Get
            ' Tuesday to Sunday follow the same lazy pattern as Monday, each with its own raw
            ' string.
            If pTuesday Is Nothing Then
                pTuesday = New Availability.clsAvailability(Date.Today, Date.Today.AddHours(24), pstrTuesday)
            End If
            Return pTuesday
        End Get
        Set(ByVal Value As Availability.clsAvailability)
            pTuesday = Value
        End Set
    End Property

    Public Property Wednesday() As Availability.clsAvailability
        Get
            If pWednesday Is Nothing Then
                pWednesday = New Availability.clsAvailability(Date.Today, Date.Today.AddHours(24), pstrWednesday)
            End If
            Return pWednesday
        End Get
        Set(ByVal Value As Availability.clsAvailability)
            pWednesday = Value
        End Set
    End Property

    Public Property Thursday() As Availability.clsAvailability
        Get
            If pThursday Is Nothing Then
                pThursday = New Availability.clsAvailability(Date.Today, Date.Today.AddHours(24), pstrThursday)
            End If
            Return pThursday
        End Get
        Set(ByVal Value As Availability.clsAvailability)
            pThursday = Value
        End Set
    End Property

    Public Property Friday() As Availability.clsAvailability
        Get
            If pFriday Is Nothing Then
                pFriday = New Availability.clsAvailability(Date.Today, Date.Today.AddHours(24), pstrFriday)
            End If
            Return pFriday
        End Get
        Set(ByVal Value As Availability.clsAvailability)
            pFriday = Value
        End Set
    End Property

    Public Property Saturday() As Availability.clsAvailability
        Get
            If pSaturday Is Nothing Then
                pSaturday = New Availability.clsAvailability(Date.Today, Date.Today.AddHours(24), pstrSaturday)
            End If
            Return pSaturday
        End Get
        Set(ByVal Value As Availability.clsAvailability)
            pSaturday = Value
        End Set
    End Property

    Public Property Sunday() As Availability.clsAvailability
        Get
            If pSunday Is Nothing Then
                pSunday = New Availability.clsAvailability(Date.Today, Date.Today.AddHours(24), pstrSunday)
            End If
            Return pSunday
        End Get
        Set(ByVal Value As Availability.clsAvailability)
            pSunday = Value
        End Set
    End Property

    Property FromPos As SelnoTix.Legacy.Navigation.clsPosition
    Property ToPos As SelnoTix.Legacy.Navigation.clsPosition
    Property Route As String
    Property FromPointId As Integer
    Property ToPointId As Integer


#End Region

#Region "Constructor"

    Public Sub New()

    End Sub

    Public Sub New(ByVal Air_Route_Id As String, ByVal From_Point_Id As String, ByVal To_Point_Id As String, ByVal Min As Integer, ByVal Max As Integer, ByVal FS As String, ByVal CDR_Cat As String, ByVal Monday As String, ByVal Tuesday As String, ByVal Wednesday As String, ByVal Thursday As String, ByVal Friday As String, ByVal Saturday As String, ByVal Sunday As String, ByVal WEF As Date, ByVal UNT As Date, ByVal Route As String)

        Me.New()
        Initialize(Air_Route_Id, From_Point_Id, To_Point_Id, Min, Max, FS, CDR_Cat, Monday, Tuesday, Wednesday, Thursday, Friday, Saturday, Sunday, WEF, UNT, Route)

    End Sub

    Private Sub Initialize(ByVal Air_Route_Id As String, ByVal From_Point_Id As String, ByVal To_Point_Id As String, ByVal Min As Integer, ByVal Max As Integer, ByVal FS As String, ByVal CDR_Cat As String, ByVal Monday As String, ByVal Tuesday As String, ByVal Wednesday As String, ByVal Thursday As String, ByVal Friday As String, ByVal Saturday As String, ByVal Sunday As String, ByVal WEF As Date, ByVal UNT As Date, ByVal Route As String)
        Try
            Me.Air_Route_Id = Air_Route_Id
            Me.From_Point_Id = From_Point_Id
            Me.To_Point_Id = To_Point_Id
            Me.Min = Min
            Me.Max = Max
            Me.FS = FS
            ' Goes through the property setter, so DefaultAvail is derived from the category at
            ' this point.
            Me.CDR_Cat = CDR_Cat
            ' Day strings are only stored here; the weekday getters parse them later.
            pstrMonday = Monday
            pstrTuesday = Tuesday
            pstrWednesday = Wednesday
            pstrThursday = Thursday
            pstrFriday = Friday
            pstrSaturday = Saturday
            pstrSunday = Sunday
            Me.WEF = WEF
            Me.UNT = UNT
            Me.Route = Route
        Catch ex As Exception
            Throw New Exception("NAVItems - clsCDRData", ex)
        End Try
    End Sub
#End Region

#Region "Public Methods"
    Public Function GetState(ByVal ETO As Date) As String
        Dim sAvailability() As Char
        ' Half-width of the search window in minutes, so the window spans 40 minutes centred on
        ' ETO.
        Dim idx As Integer = 20 'minutes before and after

        GetState = ""
        Try
            ' Every DayOfWeek value is covered, so sAvailability is always assigned.
            Select Case ETO.DayOfWeek
                Case DayOfWeek.Monday
                    sAvailability = Monday.ToString.ToCharArray
                Case DayOfWeek.Tuesday
                    sAvailability = Tuesday.ToString.ToCharArray
                Case DayOfWeek.Wednesday
                    sAvailability = Wednesday.ToString.ToCharArray
                Case DayOfWeek.Thursday
                    sAvailability = Thursday.ToString.ToCharArray
                Case DayOfWeek.Friday
                    sAvailability = Friday.ToString.ToCharArray
                Case DayOfWeek.Saturday
                    sAvailability = Saturday.ToString.ToCharArray
                Case DayOfWeek.Sunday
                    sAvailability = Sunday.ToString.ToCharArray
            End Select


            'Get array step -- seconds per interval

            Dim startOfDay = New DateTime(ETO.Year, ETO.Month, ETO.Day)
            Dim endOfDay = startOfDay.AddHours(24)
            ' A whole calendar day (86400 seconds) is split evenly over the string, so each
            ' character covers stepSec seconds.
            Dim secondsPerDay = DateDiff(DateInterval.Second, startOfDay, endOfDay)
            Dim stepSec = CDbl(secondsPerDay) / CDbl(sAvailability.Length)
            ' Window bounds are seconds from ETO's midnight. Near midnight they can go below zero
            ' or past 86400, and the neighbouring day's string is not consulted.
            Dim startSec = DateDiff(DateInterval.Second, startOfDay, ETO.AddMinutes(-idx))
            Dim endSec = DateDiff(DateInterval.Second, startOfDay, ETO.AddMinutes(idx))

            For step_Renamed = 1 To sAvailability.Length
                ' Slot step is tested by its end time, step*stepSec. Example: 96 characters give
                ' stepSec 900; ETO 10:00 gives a window of 34800 to 37200, which takes steps 39,
                ' 40 and 41 (35100, 36000, 36900), that is characters 38 to 40.
                If step_Renamed * stepSec >= startSec And step_Renamed * stepSec <= endSec Then
                    ' "0" and "1" overwrite the result and the scan goes on, so the last one in
                    ' the window wins. "2" to "5" stop the scan at the first one found. Other
                    ' characters leave the result unchanged, and if no slot falls in the window
                    ' the empty string is returned.
                    If sAvailability(step_Renamed - 1) = "0" Then
                        GetState = "0"
                    ElseIf sAvailability(step_Renamed - 1) = "1" Then
                        GetState = "1"
                    ElseIf sAvailability(step_Renamed - 1) = "2" Then
                        GetState = "2"
                        Exit For
                    ElseIf sAvailability(step_Renamed - 1) = "3" Then
                        GetState = "3"
                        Exit For
                    ElseIf sAvailability(step_Renamed - 1) = "4" Then
                        GetState = "4"
                        Exit For
                    ElseIf sAvailability(step_Renamed - 1) = "5" Then
                        GetState = "5"
                        Exit For
                    End If
                End If
            Next step_Renamed

            Return GetState
        Catch ex As Exception
            Throw New Exception("PPSData - clsCDRData", ex)
        End Try
    End Function

    Public Sub ApplyCRAM(ByVal CRAM As clsCRAMData)
        Dim ActiveDay As Availability.clsAvailability
        Dim ActiveFrom As Date
        Dim ActiveUntil As Date
        Dim StorageAvail As Boolean = False
        Dim Avail As Availability.AvailType


        Try

            ' The first pass works on the weekday of ValidFrom. Only the hour and minute of the
            ' CRAM times are used, added to that weekday object's PeriodStart.
            Select Case CRAM.ValidFrom.DayOfWeek
                Case DayOfWeek.Sunday : ActiveDay = Me.Sunday
                Case DayOfWeek.Monday : ActiveDay = Me.Monday
                Case DayOfWeek.Tuesday : ActiveDay = Me.Tuesday
                Case DayOfWeek.Wednesday : ActiveDay = Me.Wednesday
                Case DayOfWeek.Thursday : ActiveDay = Me.Thursday
                Case DayOfWeek.Friday : ActiveDay = Me.Friday
                Case DayOfWeek.Saturday : ActiveDay = Me.Saturday
            End Select

' Runs at most twice. StorageAvail is true only between a pass that ends at PeriodEnd and the
' following pass for the ValidTo weekday, and that pass resets it.
NextDay:
            If StorageAvail = False Then
                ActiveFrom = ActiveDay.PeriodStart.AddHours(CRAM.ValidFrom.Hour)
                ActiveFrom = ActiveFrom.AddMinutes(CRAM.ValidFrom.Minute)
            Else
                ActiveFrom = ActiveDay.PeriodStart
            End If

            ' Only the day-of-month numbers are compared. Example: ValidFrom Monday 22:00 and
            ' ValidTo Tuesday 06:00 set Monday from 22:00 to PeriodEnd, then Tuesday from
            ' PeriodStart to 06:00; any days between the two weekdays are not touched.
            If CRAM.ValidFrom.Day = CRAM.ValidTo.Day Or StorageAvail = True Then
                ActiveUntil = ActiveDay.PeriodStart.AddHours(CRAM.ValidTo.Hour)
                ActiveUntil = ActiveUntil.AddMinutes(CRAM.ValidTo.Minute)
                StorageAvail = False
            Else
                ActiveUntil = ActiveDay.PeriodEnd
                StorageAvail = True
            End If

            ' Avail is set only for these two route types; for any other type, SetAvailability
            ' receives the enum's default value.
            If CRAM.AirRouteType = CRAMAvailabilityType.LACDR.ToString Then Avail = AvailType.CDR2OPENED
            If CRAM.AirRouteType = CRAMAvailabilityType.LCATSRTE.ToString Then Avail = AvailType.CDR1CLOSED

            ActiveDay.SetAvailability(ActiveFrom, ActiveUntil, Avail)

            If StorageAvail Then
                Select Case CRAM.ValidTo.DayOfWeek
                    Case DayOfWeek.Sunday : ActiveDay = Me.Sunday
                    Case DayOfWeek.Monday : ActiveDay = Me.Monday
                    Case DayOfWeek.Tuesday : ActiveDay = Me.Tuesday
                    Case DayOfWeek.Wednesday : ActiveDay = Me.Wednesday
                    Case DayOfWeek.Thursday : ActiveDay = Me.Thursday
                    Case DayOfWeek.Friday : ActiveDay = Me.Friday
                    Case DayOfWeek.Saturday : ActiveDay = Me.Saturday
                End Select
                ' Jumping back skips the weekday selection at the top, so the ValidTo weekday
                ' chosen here is kept.
                GoTo NextDay
            End If

        Catch ex As Exception
            Throw New Exception("NAVItems - clsCDRData", ex)
        End Try
    End Sub

    Public Function Clone() As clsCDRData
        Try
            ' Built from the raw weekday strings and pCDR_Cat, so the copy gets fresh weekday
            ' objects without ApplyCRAM changes or setter values, and its DefaultAvail is derived
            ' again. Availability, Dato, FromPos, ToPos, FromPointId, ToPointId, WEFTime, UNTTime
            ' and Prior_Seq are not copied.
            Dim NewCDR As New clsCDRData(Air_Route_Id, From_Point_Id, To_Point_Id, Min, Max, FS, pCDR_Cat, pstrMonday, pstrTuesday, pstrWednesday, pstrThursday, pstrFriday, pstrSaturday, pstrSunday, WEF, UNT, Route)
            Return NewCDR
        Catch ex As Exception
            Throw New Exception("NAVItems - clsCDRData", ex)
        End Try

    End Function

#End Region

#Region "Conversion helpers"
    ''' <summary>
    ''' These helpers wrap BitConverter: byte order follows the machine's endianness, and any
    ''' failure is rethrown wrapped.
    ''' </summary>
    Private Function IntToByteArray(ByVal Int As Integer) As Byte()
        Try
            Return BitConverter.GetBytes(Int)
        Catch ex As Exception
            Throw New Exception("PPSData - clsAPTData", ex)
        End Try
    End Function

    Private Function ByteArrayToInteger(ByVal Arr As Byte()) As Integer
        Try
            ' Reads the first four bytes; a null array or one shorter than four bytes throws, and
            ' the error is wrapped.
            Return BitConverter.ToInt32(Arr, 0)
        Catch ex As Exception
            Throw New Exception("PPSData - clsAPTData", ex)
        End Try
    End Function

    Private Function IntToByteArray(ByVal Sht As Int16) As Byte()
        Try
            ' The Int16 overload returns two bytes.
            Return BitConverter.GetBytes(Sht)
        Catch ex As Exception
            Throw New Exception("PPSData - clsAPTData", ex)
        End Try
    End Function

    Private Function ByteArrayToshort(ByVal Arr As Byte()) As Int16
        Try
            ' Needs at least two bytes, starting at index 0.
            Return BitConverter.ToInt16(Arr, 0)
        Catch ex As Exception
            Throw New Exception("PPSData - clsAPTData", ex)
        End Try
    End Function

    Private Function ByteArrayToSingle(ByVal Arr As Byte()) As Single
        Try
            ' Needs at least four bytes and reads them as an IEEE single-precision value.
            Return BitConverter.ToSingle(Arr, 0)
        Catch ex As Exception
            Throw New Exception("PPSData - clsAPTData", ex)
        End Try
    End Function

    Private Function SingleToByteArray(ByVal Sng As Single) As Byte()
        Try
            Return BitConverter.GetBytes(Sng)
        Catch ex As Exception
            Throw New Exception("PPSData - clsAPTData", ex)
        End Try
    End Function

#End Region

End Class

#End Region
