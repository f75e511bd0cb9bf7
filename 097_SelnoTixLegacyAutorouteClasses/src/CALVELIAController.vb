' Computes a distance for each autoroute segment and writes it into the segment's Dist, either as
' plain great-circle distance or through a wind-based CALVELIA controller. GetDistanceCalculator
' picks the calculator from the start data's CalcMethod, and callers then pass one segment or a
' whole dictionary to CalcDist. The CALVELIA calculator reads an interpolation switch once, at
' construction. With it on, each segment gets the raw flight level and its own time over its start
' point; with it off, every segment shares one snapped level and one wind time. Both calculators
' skip NAT and SRS segments unless AllowCalculatingAllSegments is true, and they rethrow failures
' as a new Exception carrying the original's text.
Option Explicit On
Imports System.Linq
Imports SelnoTix.Legacy.Navigation

Public MustInherit Class DistanceCalculator
    Public Shared Function GetDistanceCalculator(ByVal AutorouteStartData As clsAutorouteStartData) As DistanceCalculator
        Dim distanceCalculator As DistanceCalculator
        ' Only CalcMethod CALVELIA gives the wind-based calculator. Nothing, Distance or any other
        ' value, including an unset 0, gives great-circle.
        If Not AutorouteStartData Is Nothing AndAlso AutorouteStartData.CalcMethod = AutorouteCalcMethod.Distance Then
            distanceCalculator = New GCDistanceCalculator
        ElseIf Not AutorouteStartData Is Nothing AndAlso AutorouteStartData.CalcMethod = AutorouteCalcMethod.CALVELIA Then
            distanceCalculator = New CALVELIADistanceCalculator(AutorouteStartData)
        Else
            distanceCalculator = New GCDistanceCalculator
        End If
        Return distanceCalculator
    End Function
    ''' <summary>
    ''' In both implementations shown, AllowCalculatingAllSegments = True lifts the skip of NAT and
    ''' SRS segments; otherwise those segments keep whatever Dist they already had.
    ''' </summary>
    Public MustOverride Sub CalcDist(ByVal ARSegment As clsAutoRouteSegment, Optional ByVal AllowCalculatingAllSegments As Boolean = False)
    Public MustOverride Sub CalcDist(ByVal ARSegmentList As Dictionary(Of String, clsAutoRouteSegment), Optional ByVal AllowCalculatingAllSegments As Boolean = False)
End Class

Public Class CALVELIADistanceCalculator
    Inherits DistanceCalculator

    ''' <summary>
    ''' Set once by the constructor and read by every CALVELIA step for STD, Speed, Flightlevel and
    ''' the departure position.
    ''' </summary>
    Friend _AutorouteStartData As clsAutorouteStartDataBaseClass
    ''' <summary>
    ''' After the constructor this always ends with "\", and it is handed unchanged to the
    ''' controller when that is first built.
    ''' </summary>
    Friend _MetDir As String
    ''' <summary>
    ''' Fixed at construction, so a later change to the registry setting has no effect on an
    ''' existing calculator.
    ''' </summary>
    Friend _Interpolate As Boolean
    ''' <summary>
    ''' Left Nothing until GetCALVELIAController first needs it, then reused for every later call on
    ''' this instance.
    ''' </summary>
    Friend _CALVELIACtrl As CALVELIA.CALVELIAController

    ''' <summary>
    ''' Raised only from GetCALVELIAElements, and only for a non-empty dictionary, to report
    ''' progress text.
    ''' </summary>
    Public Event DistCalc_Action(ByVal Action As String)


    Private ReadOnly Property InterpolateCALVELIACalculation As Boolean
        Get
            ' Interpolation defaults to on. Only the stored text "FALSE", in any letter case,
            ' turns it off. A missing setting yields the empty default and keeps it on, and so
            ' does a failed read, because the empty Catch leaves the default in place.
            Dim InterpolateCALVELIACalc As Boolean = True
            Try
                InterpolateCALVELIACalc = CBool(IIf(RegistrySettingsAdapter.GetCurrentUserAppVarSetting("WEBAUTOROUTE_INTERPOLATE_CALVELIA_CALC", String.Empty).ToUpper = "FALSE", False, True))
            Catch
            End Try
            Return InterpolateCALVELIACalc
        End Get
    End Property
    ''' <summary>
    ''' The factory checks the start data for Nothing before calling this. A Nothing argument here,
    ''' or a Nothing MetDirectoryPath, throws at the _MetDir lines.
    ''' </summary>
    Public Sub New(ByVal AutorouteStartData As clsAutorouteStartData)
        _AutorouteStartData = AutorouteStartData
        _MetDir = AutorouteStartData.MetDirectoryPath
        If Not _MetDir.EndsWith("\") Then _MetDir &= "\"
        _Interpolate = InterpolateCALVELIACalculation
    End Sub
    ''' <summary>
    ''' Picks the 6-hour slot (hours 0, 6, …, 60 from midnight of STD's date) nearest the flight's
    ''' midpoint. That midpoint is STD plus half the great-circle minutes from ADEP to DEST at
    ''' Speed. Example: STD 10:00 and 300 minutes give a midpoint of 12:30. The first slot past it
    ''' is 18:00, and 12:30 lies 0:30 from 12:00 but 5:30 from 18:00, so 12:00 is returned. When
    ''' both slots are equally far away, the later one wins. If the midpoint lies beyond hour 60,
    ''' the loop finds nothing and STD itself is returned.
    ''' </summary>
    Public Function GetCALVELIAWindTime(ByVal AutorouteStartData As clsAutorouteStartData) As DateTime
        Try
            GetCALVELIAWindTime = AutorouteStartData.STD
            Dim ETO As DateTime = AutorouteStartData.STD.AddMinutes(AutorouteStartData.ADEP.Position.GCTimeToPos(AutorouteStartData.DEST.Position, AutorouteStartData.Speed) / 2)

            Dim Zulu As DateTime = AutorouteStartData.STD.Date
            For i As Integer = 0 To 60 Step 6
                Zulu = AutorouteStartData.STD.Date.AddHours(i)
                If Zulu > ETO Then
                    If i = 0 Then
                        Return Zulu
                    End If

                    Dim PrevZulu As DateTime = AutorouteStartData.STD.Date.AddHours(i - 6)
                    If (ETO.Subtract(PrevZulu) < Zulu.Subtract(ETO)) Then
                        Return PrevZulu
                    Else
                        Return Zulu
                    End If
                End If
            Next
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Snaps a flight level to the nearest entry of the fixed table, clamping at 50 and 530.
    ''' Example: 310 is 10 above 300 and 30 below 340, so it gives 300. An exact midpoint such as
    ''' 320 gives the upper level, 340, because the test is a strict "&lt;". Index i-1 is never
    ''' negative, because any FL reaching the loop is above 50, the first entry.
    ''' </summary>
    Public Function GetESADFL(ByVal FL As Integer) As Integer
        Try
            If FL <= 50 Then Return 50
            If FL >= 530 Then Return 530
            Dim lstESADFL As New List(Of Integer)(New Integer() {50, 100, 140, 180, 240, 300, 340, 390, 450, 530})
            For i As Integer = 0 To lstESADFL.Count - 1
                If lstESADFL(i) = FL Then
                    Return FL
                ElseIf lstESADFL(i) > FL Then
                    If FL - lstESADFL(i - 1) < lstESADFL(i) - FL Then Return lstESADFL(i - 1) Else Return lstESADFL(i)
                End If
            Next
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' With interpolation on, returns STD plus the great-circle minutes from ADEP to the segment's
    ''' FromPoint; with it off, returns the one shared wind time. If FromPoint or its Position is
    ''' Nothing, neither Return runs and the function gives the default DateTime.
    ''' </summary>
    Friend Function GetETO(ByVal ARSegment As clsAutoRouteSegment) As DateTime
        Try
            If Not ARSegment.FromPoint Is Nothing AndAlso Not ARSegment.FromPoint.Position Is Nothing Then
                If _Interpolate Then
                    Return _AutorouteStartData.STD.AddMinutes(_AutorouteStartData.ADEP.Position.GCTimeToPos(GetPosition(ARSegment.FromPoint.Position), _AutorouteStartData.Speed))
                Else
                    Return GetCALVELIAWindTime(_AutorouteStartData)
                End If
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    Friend Function GetFL() As Integer
        Try
            If _Interpolate Then
                Return _AutorouteStartData.Flightlevel
            Else
                Return GetESADFL(_AutorouteStartData.Flightlevel)
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Lazily builds the controller from the met directory and the interpolation switch.
    ''' </summary>
    Friend Function GetCALVELIAController() As CALVELIA.CALVELIAController
        If _CALVELIACtrl Is Nothing Then _CALVELIACtrl = New CALVELIA.CALVELIAController(_MetDir, _Interpolate)
        Return _CALVELIACtrl
    End Function

    Public Overrides Sub CalcDist(ByVal ARSegment As clsAutoRouteSegment, Optional ByVal AllowCalculatingAllSegments As Boolean = False)
        Try
            ' AndAlso binds tighter than OrElse, so this reads: Allow OrElse (not NAT AndAlso not
            ' SRS). GetFL and GetETO are both evaluated before CalcCALVELIADist runs.
            If AllowCalculatingAllSegments OrElse ARSegment.Type <> ASType.NAT AndAlso ARSegment.Type <> ASType.SRS Then
                CalcCALVELIADist(ARSegment, GetFL, GetETO(ARSegment))
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The clsCALVELIA arguments go both latitudes, then both longitudes, then level, time and
    ''' speed. Unlike the dictionary path, a zero result is stored as it is, with no great-circle
    ''' fallback. A missing point or position surfaces as a wrapped exception.
    ''' </summary>
    Friend Sub CalcCALVELIADist(ByVal ARSegment As clsAutoRouteSegment, ByVal FL As Integer, ByVal ETO As DateTime)
        Try

            Dim CALVELIAElement As New CALVELIA.clsCALVELIA(ARSegment.FromPoint.Position.Latitude, ARSegment.ToPoint.Position.Latitude, _
                                                ARSegment.FromPoint.Position.Longitude, ARSegment.ToPoint.Position.Longitude, FL, ETO, _AutorouteStartData.Speed)
            GetCALVELIAController().CalculateCALVELIA(CALVELIAElement)
            ARSegment.Dist = CALVELIAElement.CALVELIA
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Elements are built for every segment that has points, NAT and SRS included, so the
    ''' controller computes them all in one batch; the type test below only decides which Dist
    ''' values are written.
    ''' </summary>
    Public Overrides Sub CalcDist(ByVal ARSegmentList As Dictionary(Of String, clsAutoRouteSegment), Optional ByVal AllowCalculatingAllSegments As Boolean = False)
        Dim CALVELIAElementList As New List(Of CALVELIA.clsCALVELIA)
        Try
            ' Copying Values into a list lets index i reach the same segment that element i was
            ' built from, since both walk the unchanged dictionary in the same order.
            Dim ARSegmentValues As New List(Of clsAutoRouteSegment)(ARSegmentList.Values)
            CALVELIAElementList = GetCALVELIAElements(ARSegmentList)

            CalcCALVELIADist(CALVELIAElementList)
            ' GetCALVELIAElements drops segments lacking a point or position. One such segment makes
            ' the counts differ, and the whole call throws without setting any Dist.
            If ARSegmentValues.Count = CALVELIAElementList.Count Then
                For i As Integer = 0 To CALVELIAElementList.Count - 1
                    If AllowCalculatingAllSegments OrElse ARSegmentValues(i).Type <> ASType.NAT AndAlso ARSegmentValues(i).Type <> ASType.SRS Then
                        ARSegmentValues(i).Dist = CALVELIAElementList(i).CALVELIA
                        ' A result of exactly 0 is replaced by the great-circle distance between
                        ' the same two points.
                        If ARSegmentValues(i).Dist = 0 Then
                            ARSegmentValues(i).Dist = CalculateDistance(ARSegmentValues(i).FromPoint, ARSegmentValues(i).ToPoint)
                        End If
                    End If
                Next
            Else
                Throw New Exception("Error calculating CALVELIA distance - Number of elements in the ARSegmentValues list doesn't match the number of elements in the CALVELIAElementList")
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub

    '/// <summary>
    '        /// For some reason, CALVELIA sometimes fails, and leaves values zeroes
    '        /// This is only a temporary way to handle this
    '        /// </summary>
    Private Function CalculateDistance(ByVal fromPoint As SelnoTix.NavigationDatabase.Interfaces.IPoint, ByVal toPoint As SelnoTix.NavigationDatabase.Interfaces.IPoint) As Double
        Return CalculateDistance(fromPoint.Position, toPoint.Position)
    End Function
    Private Function CalculateDistance(ByVal fromPosition As SelnoTix.Utility.ASGeometry.Coordinates.ISphericalCoordinate, ByVal toPosition As SelnoTix.Utility.ASGeometry.Coordinates.ISphericalCoordinate) As Double
        Return GetPosition(fromPosition).GCDistanceTo(GetPosition(toPosition))
    End Function

    ''' <summary>
    ''' Segments lacking either point or either position are left out, which is what can shift
    ''' indexes in the caller. An empty dictionary yields an empty list and raises no events.
    ''' </summary>
    Private Function GetCALVELIAElements(ByRef ARSegmentList As Dictionary(Of String, clsAutoRouteSegment)) As List(Of CALVELIA.clsCALVELIA)
        Dim CALVELIAElementList As New List(Of CALVELIA.clsCALVELIA)

        Try
            If ARSegmentList.Count > 0 Then
                Dim FL As Integer
                Dim ETO As DateTime
                ' Without interpolation, the level and time are computed once here and shared by
                ' every element. With interpolation, the level stays raw and the time is set per
                ' segment inside the loop.
                If _Interpolate Then
                    RaiseEvent DistCalc_Action("Calculating CALVELIA distances")
                    FL = _AutorouteStartData.Flightlevel
                Else
                    RaiseEvent DistCalc_Action("Calculating CALVELIA distances")
                    RaiseEvent DistCalc_Action("Finding ESADFL from FlightLevel: " & _AutorouteStartData.Flightlevel)
                    FL = GetESADFL(_AutorouteStartData.Flightlevel)
                    RaiseEvent DistCalc_Action("ESADFL found: " & FL)
                    ETO = GetCALVELIAWindTime(_AutorouteStartData)
                    RaiseEvent DistCalc_Action("ETO found: " & ETO.ToShortDateString & " " & ETO.ToShortTimeString)
                End If
                For Each ARS As clsAutoRouteSegment In ARSegmentList.Values
                    If Not ARS.FromPoint Is Nothing AndAlso Not ARS.FromPoint.Position Is Nothing AndAlso Not ARS.ToPoint Is Nothing AndAlso Not ARS.ToPoint.Position Is Nothing Then
                        If _Interpolate Then
                            ' Time over this segment's start point: STD plus the great-circle
                            ' minutes from ADEP to FromPoint at the planned Speed.
                            ETO = _AutorouteStartData.STD.AddMinutes(_AutorouteStartData.ADEP.Position.GCTimeToPos(GetPosition(ARS.FromPoint.Position), _AutorouteStartData.Speed))
                        End If
                        Dim CALVELIA As New CALVELIA.clsCALVELIA(ARS.FromPoint.Position.Latitude, ARS.ToPoint.Position.Latitude, _
                                                     ARS.FromPoint.Position.Longitude, ARS.ToPoint.Position.Longitude, FL, ETO, _AutorouteStartData.Speed)
                        CALVELIAElementList.Add(CALVELIA)
                    End If
                Next
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
        Return CALVELIAElementList
    End Function

    ''' <summary>
    ''' Copies a coordinate's latitude and longitude into a clsPosition, so that the great-circle
    ''' time and distance methods can be called on it.
    ''' </summary>
    Private Function GetPosition(ByVal coordinate As SelnoTix.Utility.ASGeometry.Coordinates.ISphericalCoordinate) As clsPosition
        Return New clsPosition(coordinate.Latitude, coordinate.Longitude)
    End Function

    ''' <summary>
    ''' Sends the whole list to the controller in a single call; each element's CALVELIA value is
    ''' read afterwards by the caller.
    ''' </summary>
    Private Sub CalcCALVELIADist(ByVal CALVELIAElementList As List(Of CALVELIA.clsCALVELIA))
        Try
            GetCALVELIAController().CalculateCALVELIA(CALVELIAElementList)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub
End Class

Public Class GCDistanceCalculator
    Inherits DistanceCalculator

    Public Event DistCalc_Action(ByVal Action As String)

    ''' <summary>
    ''' Unlike the CALVELIA path, a segment with a missing point or position is skipped silently,
    ''' and its Dist keeps its earlier value.
    ''' </summary>
    Public Overrides Sub CalcDist(ByVal ARSegment As clsAutoRouteSegment, Optional ByVal AllowCalculatingAllSegments As Boolean = False)
        Try
            If AllowCalculatingAllSegments OrElse ARSegment.Type <> ASType.NAT AndAlso ARSegment.Type <> ASType.SRS Then
                If ARSegment.FromPoint IsNot Nothing AndAlso ARSegment.FromPoint.Position IsNot Nothing AndAlso _
                   ARSegment.ToPoint IsNot Nothing AndAlso ARSegment.ToPoint.Position IsNot Nothing Then
                    ARSegment.Dist = CType(ARSegment.FromPoint.Position, SelnoTix.Utility.ASGeometry.Coordinates.ICoordinate).CalcDistanceTo(CType(ARSegment.ToPoint.Position, SelnoTix.Utility.ASGeometry.Coordinates.ICoordinate), False)
                End If
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Applies the same filter and null checks as the single-segment overload, once for each key's
    ''' segment.
    ''' </summary>
    Public Overrides Sub CalcDist(ByVal ARSegmentList As System.Collections.Generic.Dictionary(Of String, clsAutoRouteSegment), Optional ByVal AllowCalculatingAllSegments As Boolean = False)
        Dim ARS As clsAutoRouteSegment
        Try
            For Each ID As String In ARSegmentList.Keys
                ARS = ARSegmentList.Item(ID)
                If AllowCalculatingAllSegments OrElse ARS.Type <> ASType.NAT AndAlso ARS.Type <> ASType.SRS Then

                    If ARS.FromPoint IsNot Nothing AndAlso ARS.FromPoint.Position IsNot Nothing AndAlso _
                       ARS.ToPoint IsNot Nothing AndAlso ARS.ToPoint.Position IsNot Nothing Then
                        ARS.Dist = CType(ARS.FromPoint.Position, SelnoTix.Utility.ASGeometry.Coordinates.ICoordinate).CalcDistanceTo(CType(ARS.ToPoint.Position, SelnoTix.Utility.ASGeometry.Coordinates.ICoordinate), False)
                    End If
                End If
            Next

        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub

End Class
