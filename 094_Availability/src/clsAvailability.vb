' Models a time window from PeriodStart to PeriodEnd, split into Length equal slots, where each
' slot holds an AvailType code stored as an integer. Constructors either take explicit dates with
' a slot count or digit string, or derive the window and slot count from an AvailPeriod and a
' reference date. Assigning PeriodStart, PeriodEnd or Length rebuilds the slot list filled with
' DefaultAvail, so DefaultAvail must be set before those properties and any parsed string loaded
' after them. SetAvailability then overwrites the slots covered by a time range, and ToString
' returns one digit per slot.
Option Strict On
Option Explicit On

''' <summary>
''' Codes stored in each slot; ToString writes each one as the digit equal to its numeric value,
''' which the string constructor reads back.
''' </summary>
Public Enum AvailType
    [NOTCDR] = 0
    [CDR1] = 1
    [CDR2] = 2
    [CDR3] = 3
    [CDR1CLOSED] = 4
    [CDR2OPENED] = 5
End Enum

''' <summary>
''' Selects both the length of the window and its slot granularity in the period-based InitObject.
''' </summary>
Public Enum AvailPeriod
    [Minute]
    [Hour]
    [Day]
    [Week]
    [Year]
End Enum

Public Class clsAvailability
    'Variables
    Private _PeriodStart As DateTime
    Private _PeriodEnd As DateTime
    ''' <summary>
    ''' Number of slots; SetAvailability divides the window evenly among them.
    ''' </summary>
    Private _Length As Integer
    Private _DefaultAvail As AvailType = AvailType.NOTCDR
    ''' <summary>
    ''' One integer code per slot, with index 0 being the slot that starts at PeriodStart.
    ''' </summary>
    Private _Availability As New List(Of Integer)

    'Consts
    Private Const NotCDR As String = "0"
    Private Const CDR1 As String = "1"
    Private Const CDR2 As String = "2"
    Private Const CDR3 As String = "3"
    Private Const CDR1CLOSED As String = "4"
    Private Const CDR2OPENED As String = "5"


#Region "New"
    Public Sub New(ByVal StartDate As DateTime, ByVal EndDate As DateTime)
        ' Without a count, the window gets 24 slots.
        InitObject(StartDate, EndDate, 24)
    End Sub

    Public Sub New(ByVal StartDate As DateTime, ByVal EndDate As DateTime, ByVal Length As Integer)
        InitObject(StartDate, EndDate, Length)
    End Sub

    Public Sub New(ByVal StartDate As DateTime, ByVal EndDate As DateTime, ByVal AvailabilityString As String)
        ' The slot count comes from the string, one slot per character.
        InitObject(StartDate, EndDate, AvailabilityString.Length, AvailabilityString)
    End Sub

    Public Sub New(ByVal Period As AvailPeriod)
        InitObject(Period)
    End Sub

    Public Sub New(ByVal Period As AvailPeriod, ByVal RefDate As DateTime)
        InitObject(Period, RefDate)
    End Sub

    Public Sub New(ByVal Period As AvailPeriod, ByVal Avail As AvailType)
        InitObject(Period, Avail)
    End Sub

    Public Sub New(ByVal Period As AvailPeriod, ByVal RefDate As DateTime, ByVal Avail As AvailType)
        InitObject(Period, RefDate, Avail)
    End Sub
#End Region

#Region "Init Object"

    Private Sub InitObject(ByVal dteStartDate As DateTime, ByVal dteEndDate As DateTime, ByVal intLength As Integer)
        Try
            PeriodStart = dteStartDate
            PeriodEnd = dteEndDate
            Length = intLength
        Catch ex As Exception
            MsgBox(ex.ToString)

        End Try

    End Sub

    Private Sub InitObject(ByVal dteStartDate As DateTime, ByVal dteEndDate As DateTime, ByVal intLength As Integer, ByVal AvailabilityString As String)
        Try
            PeriodStart = dteStartDate
            PeriodEnd = dteEndDate
            Length = intLength
            ' This must come after the three property assignments above, because each of them
            ' rebuilds the list with DefaultAvail and would wipe the parsed values.
            _Availability = SplitString(AvailabilityString)
        Catch ex As Exception
            MsgBox(ex.ToString)

        End Try

    End Sub

    Private Sub InitObject(ByVal Period As AvailPeriod, ByVal dteRefDate As DateTime)
        InitObject(Period, dteRefDate, DefaultAvail)
    End Sub

    Private Sub InitObject(ByVal Period As AvailPeriod)
        ' Uses the current time as the reference date.
        InitObject(Period, Now, DefaultAvail)
    End Sub

    Private Sub InitObject(ByVal Period As AvailPeriod, ByVal Avail As AvailType)
        InitObject(Period, Now, Avail)
    End Sub

    Private Sub InitObject(ByVal Period As AvailPeriod, ByVal Refdate As DateTime, ByVal avail As AvailType)
        Try
            ' Set before the dates and length, so the rebuilds they trigger fill the slots with
            ' this code.
            DefaultAvail = avail
            Select Case Period
                Case AvailPeriod.Minute
                    ' Truncates to the whole minute, which is then split into 60 one-second slots.
                    PeriodStart = Refdate.Date.AddHours(Refdate.Hour).AddMinutes(Refdate.Minute)
                    PeriodEnd = PeriodStart.AddMinutes(1)
                    Length = 60
                Case AvailPeriod.Hour
                    ' Truncates to the whole hour, which is then split into 60 one-minute slots.
                    PeriodStart = Refdate.Date.AddHours(Refdate.Hour)
                    PeriodEnd = PeriodStart.AddHours(1)
                    Length = 60
                Case AvailPeriod.Day
                    PeriodStart = Refdate.Date
                    PeriodEnd = PeriodStart.AddDays(1)
                    Length = 24
                Case AvailPeriod.Week
                    ' Steps back to the Monday of the reference date's week; for example, a
                    ' Thursday goes back 3 days. The week then runs from Monday to the next Monday
                    ' in 7 daily slots.
                    Select Case Refdate.DayOfWeek
                        Case DayOfWeek.Monday
                            PeriodStart = Refdate.Date
                        Case DayOfWeek.Tuesday
                            PeriodStart = Refdate.Date.AddDays(-1)
                        Case DayOfWeek.Wednesday
                            PeriodStart = Refdate.Date.AddDays(-2)
                        Case DayOfWeek.Thursday
                            PeriodStart = Refdate.Date.AddDays(-3)
                        Case DayOfWeek.Friday
                            PeriodStart = Refdate.Date.AddDays(-4)
                        Case DayOfWeek.Saturday
                            PeriodStart = Refdate.Date.AddDays(-5)
                        Case DayOfWeek.Sunday
                            PeriodStart = Refdate.Date.AddDays(-6)
                    End Select
                    PeriodEnd = PeriodStart.AddDays(7)
                    Length = 7
                Case AvailPeriod.Year
                    PeriodStart = DateSerial(Refdate.Year, 1, 1)
                    PeriodEnd = PeriodStart.AddYears(1)
                    ' One slot per day, giving 365, or 366 when the year contains 29 February.
                    Length = CInt(DateDiff(Microsoft.VisualBasic.DateInterval.Day, PeriodStart, PeriodEnd))
                Case Else
                    ' Only reached for a value that is not one of the named periods; it falls back
                    ' to the Day layout.
                    PeriodStart = Refdate.Date
                    PeriodEnd = PeriodStart.AddDays(1)
                    Length = 24
            End Select
        Catch ex As Exception
            MsgBox(ex.ToString)

        End Try


    End Sub

    ''' <summary>
    ''' Converts each character to its digit value with Val, so "0120" gives 0, 1, 2, 0; a character
    ''' that is not a digit becomes 0.
    ''' </summary>
    Private Function SplitString(ByVal AvailabilityString As String) As List(Of Integer)

        Dim intTemp As New List(Of Integer)
        Try
            Dim strTemp() As Char = AvailabilityString.ToCharArray
            For Each x As Char In strTemp
                intTemp.Add(Val(x))
            Next

            Return intTemp
        Catch ex As Exception
            MsgBox(ex.ToString)

        End Try

    End Function

#End Region

#Region "Properties"

#Region "Accessible"

    Public Property PeriodStart() As DateTime
        Get
            Return _PeriodStart
        End Get
        Set(ByVal value As DateTime)
            _PeriodStart = value
            ' Date and Integer fields are value types and are never Nothing, so this test always
            ' passes. Every assignment therefore rebuilds the slot list and discards any slot
            ' values set earlier.
            If IsNothing(_PeriodEnd) = False And IsNothing(_Length) = False Then
                'kun værdier som er tilsat skal sættes ind
                InitAvailability()
            End If
        End Set
    End Property

    Public Property PeriodEnd() As DateTime
        Get
            Return _PeriodEnd
        End Get
        Set(ByVal value As DateTime)
            _PeriodEnd = value
            If IsNothing(_PeriodStart) = False And IsNothing(_Length) = False Then
                'kun værdier som er tilsat skal sættes ind
                InitAvailability()
            End If
        End Set
    End Property

    Public Property Length() As Integer
        Get
            Return _Length
        End Get
        Set(ByVal value As Integer)
            _Length = value
            If IsNothing(_PeriodEnd) = False And IsNothing(_PeriodStart) = False Then
                'kun værdier som er tilsat skal sættes ind
                InitAvailability()
            End If
        End Set
    End Property

    Public Property DefaultAvail() As AvailType
        Get
            Return _DefaultAvail
        End Get
        Set(ByVal value As AvailType)
            _DefaultAvail = value
        End Set
    End Property

    ''' <summary>
    ''' Indexed default property over the slots. Reads return the code as a string, and writes
    ''' convert the string with CInt; an index outside 0 to Length - 1 makes the list throw.
    ''' </summary>
    Default Public Property Availability(ByVal Index As Integer) As String
        Get
            If IsNothing(_Availability) = False Then
                Return _Availability.Item(Index).ToString
            End If
        End Get
        Set(ByVal value As String)
            If IsNothing(_Availability) = False Then
                _Availability.Item(Index) = CInt(value)
            End If
        End Set
    End Property

    Public Sub SetAvailability(ByVal AvailStart As DateTime, ByVal AvailEnd As DateTime, ByVal Avail As AvailType)
        Try
            'Start is eqal to or bigger than periodstart 
            If ((AvailStart < PeriodStart) Or (AvailStart > PeriodEnd)) Then
                Throw New Exception("Start time is outside scope") 'exceptionnen result i throw as new exeption i den kaldende method
            End If

            'Start is eqal to or bigger than periodstart 
            If ((AvailStart < PeriodStart) Or (AvailStart > PeriodEnd)) Then
                Throw New Exception("Start time is outside scope")
            End If

            If ((AvailEnd < PeriodStart) Or (AvailEnd > PeriodEnd)) Then
                Throw New Exception("End time is outside scope")
            End If

            If AvailEnd < AvailStart Then
                Throw New Exception("Start time must be before End time")
            End If

            If Length <= 0 Then
                Throw New Exception("Length must be bigger than 0")
            End If


            Try
                ' Gives the seconds per slot; for example, a day of 24 slots gives 86400 / 24 =
                ' 3600.
                Dim lngPeriodTimer As Long = DateDiff(DateInterval.Second, PeriodStart, PeriodEnd)
                Dim dblInterval As Double = lngPeriodTimer / Length

                Dim LngStartInt As Long = DateDiff(DateInterval.Second, PeriodStart, AvailStart)
                Dim lngEndEnterval As Long = DateDiff(DateInterval.Second, PeriodStart, AvailEnd)

                ' Slot index - 1 is marked when its end boundary, index * dblInterval, lies after
                ' the range start and at or before the range end. With 3600-second slots, 08:00 to
                ' 10:00 gives offsets 28800 and 36000. That marks the slots ending at 32400 and
                ' 36000, which are 08:00–09:00 and 09:00–10:00; an end at 09:30 would mark only
                ' the first.
                For index As Long = 1 To Length
                    If (LngStartInt < (index * dblInterval)) And (lngEndEnterval >= (index * dblInterval)) Then
                        _Availability.Item(CInt(index - 1)) = CInt(Avail)
                    End If
                Next

                Exit Sub
            Catch ex As Exception
                ' Errors raised during the slot loop are shown in a message box and swallowed, so
                ' the caller sees no exception.
                MsgBox(ex.ToString)
                Exit Sub

            End Try

        Catch ex As Exception
            ' The validation exceptions thrown above are caught here and reach the caller wrapped
            ' as the inner exception.
            Throw New Exception("Fejl opstået i clsAvailability.SetAvailability", ex)
        End Try

    End Sub
#End Region

#End Region

#Region "Private methods"

    Private Sub InitAvailability()
        Try
            If _Availability.Count > 0 Then
                _Availability.Clear()
            End If

            ' Refills the list with Length copies of DefaultAvail; a Length of zero or less leaves
            ' the list empty.
            For index As Long = 1 To Length
                _Availability.Add(CInt(DefaultAvail))
            Next

        Catch ex As Exception
            MsgBox(ex.ToString)

        End Try


    End Sub

#End Region

#Region "To String"
    ''' <summary>
    ''' Builds one digit per slot; for example, a Day object with DefaultAvail CDR1 yields 24 "1"
    ''' characters. The result can be passed back to the string constructor to rebuild the same
    ''' slots.
    ''' </summary>
    Public Overrides Function ToString() As String
        Try
            Dim strTemp As New System.Text.StringBuilder
            Dim strChar As String
            For index As Long = 1 To Length
                Select Case _Availability.Item(CInt(index - 1))
                    Case AvailType.NOTCDR
                        strChar = NotCDR
                    Case AvailType.CDR1
                        strChar = CDR1
                    Case AvailType.CDR2
                        strChar = CDR2
                    Case AvailType.CDR3
                        strChar = CDR3
                    Case AvailType.CDR1CLOSED
                        strChar = CDR1CLOSED
                    Case AvailType.CDR2OPENED
                        strChar = CDR2OPENED
                End Select

                strTemp.Append(strChar)
            Next

            Return strTemp.ToString
        Catch ex As Exception
            MsgBox(ex.ToString)

        End Try


    End Function

#End Region

End Class
