' Computes distances for autoroute segments by building clsCALVELIA elements and passing them to a
' CALVELIAController. Each element holds the segment's start and end latitude and longitude, a
' flight level, a time and the start data's speed. The controller fills in each element's CALVELIA
' value, which is then copied into the segment's Dist. The mode is fixed at construction. When
' interpolating, each segment uses the start data's flight level and its own time. Otherwise,
' every segment shares a rounded flight level and one time snapped to a six-hour mark. Progress
' goes out through DistCalc_Action, and every failure is rethrown as a new Exception carrying the
' original text.
Imports SelnoTix.Legacy
Imports SelnoTix.NavigationDatabase
Imports SelnoTix.NavigationDatabase.Interfaces
Imports CALVELIA
Imports log4net

Public Class CALVELIADistanceCalculator
    Inherits DistanceCalculator
    ''' <summary>
    ''' Supplies the STD, ADEP, speed and flight level that every calculation in this class reads.
    ''' </summary>
    Friend _AutorouteStartData As clsAutorouteStartDataBaseClass
    ''' <summary>
    ''' Handed to the controller when it is created, always with a trailing backslash.
    ''' </summary>
    Friend _DMIDir As String
    ''' <summary>
    ''' Chooses how flight level and time are derived, and is also passed to the controller.
    ''' </summary>
    Friend _Interpolate As Boolean
    ''' <summary>
    ''' Created on first use by GetCALVELIAController and reused after that.
    ''' </summary>
    Friend _CALVELIACtrl As CALVELIAController
    Private ReadOnly m_Log As ILog = LogManager.GetLogger(GetType(CALVELIADistanceCalculator))
    ''' <summary>
    ''' Raised only while AutorouteShared.RaiseActionEvents is true.
    ''' </summary>
    Public Event DistCalc_Action(ByVal Action As String)
    Private ReadOnly Property InterpolateCALVELIACalculation As Boolean
        Get
            Dim Ret As Boolean = True
            Try
                ' Only the value "FALSE", in any letter case, turns interpolation off. An empty
                ' value, any other text or an exception leaves it True.
                Ret = IIf(SelnoTixSettings.GetCurrentUserAppVarSetting("WEBAUTOROUTE_INTERPOLATE_CALVELIA_CALC", "").ToUpper = "FALSE", False, True)
            Catch
            End Try
            Return Ret
        End Get
    End Property
    Sub New(ByVal AutorouteStartData As clsAutorouteStartDataBaseClass)
        ' Uses PPS2CBSettings.MetDir as the directory.
        Me.New(AutorouteStartData, PPS2CBSettings.MetDir)
    End Sub
    Sub New(ByVal AutorouteStartData As clsAutorouteStartDataBaseClass, ByVal DMIDir As String)
        m_Log.DebugFormat("Initializing CALVELIA calculator")
        _AutorouteStartData = AutorouteStartData
        _DMIDir = DMIDir
        m_Log.DebugFormat("DMI Dir: " & _DMIDir)
        ' A directory given without a trailing backslash gets one, so the controller always
        ' receives a path ending in a backslash.
        If Not _DMIDir.EndsWith("\") Then _DMIDir += "\"
        ' The setting is read only once here, so a later change to it does not affect this
        ' instance.
        _Interpolate = InterpolateCALVELIACalculation
    End Sub
    ''' <summary>
    ''' Takes the midpoint time, STD plus half the ADEP-to-DEST travel minutes, and snaps it to the
    ''' nearest six-hour mark counted from midnight of the STD's day. It scans marks from 0 to 60
    ''' hours. Example: STD 10:00 and 180 travel minutes give a midpoint of 11:30. The 12:00 mark is
    ''' the first one later than that, and 11:30 is 5:30 after 06:00 but only 0:30 before 12:00, so
    ''' 12:00 is returned. If no mark up to 60 hours is later, STD itself is returned.
    ''' </summary>
    Function GetCALVELIAWindTime(ByVal AutorouteStartData As clsAutorouteStartData) As Date
        Dim Ret As New Date
        Dim i As Integer
        Dim ETO, ETO2, Hold As Date
        Try
            Ret = AutorouteStartData.STD
            ETO = AutorouteStartData.STD.AddMinutes(AutorouteStartData.ADEP.Position.GCTimeToPos(AutorouteStartData.DEST.Position, AutorouteStartData.Speed) / 2)
            ETO2 = AutorouteStartData.STD.Date
            For i = 0 To 60 Step 6
                ETO2 = AutorouteStartData.STD.Date.AddHours(i)
                If ETO2 > ETO Then
                    If i = 0 Then
                        Ret = ETO2
                    Else
                        Hold = AutorouteStartData.STD.Date.AddHours(i - 6)
                        ' On an exact tie, the later mark wins.
                        If ETO.Subtract(Hold) < ETO2.Subtract(ETO) Then
                            Ret = Hold
                        Else
                            Ret = ETO2
                        End If
                    End If
                    Exit For
                End If
            Next
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
        Return Ret
    End Function
    ''' <summary>
    ''' Clamps the level to the range 50 to 530, then rounds it to the nearest entry in the fixed
    ''' list, with ties going to the higher entry. Examples: 110 gives 100, because 10 is less than
    ''' 30; 120 gives 140, because 20 is not less than 20. Since 50 is always below the level here,
    ''' the first larger entry is never at index 0, so i - 1 stays in range.
    ''' </summary>
    Function GetESADFL(ByVal FL As Integer) As Integer
        Dim Ret As Integer
        Dim i As Integer
        Dim FLList As List(Of Integer)
        Try
            If FL <= 50 Then
                Ret = 50
            ElseIf FL >= 530 Then
                Ret = 530
            Else
                FLList = New List(Of Integer)(New Integer() {50, 100, 140, 180, 240, 300, 340, 390, 450, 530})
                For i = 0 To FLList.Count - 1
                    If FLList(i) = FL Then
                        Ret = FL
                        Exit For
                    ElseIf FLList(i) > FL Then
                        If FL - FLList(i - 1) < FLList(i) - FL Then
                            Ret = FLList(i - 1)
                            Exit For
                        Else
                            Ret = FLList(i)
                            Exit For
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
        Return Ret
    End Function
    Friend Function GetETO(ByVal ARSegment As clsAutoRouteSegment) As Date
        Dim Ret As Date
        Try
            ' With either endpoint missing, the result is the default Date value.
            If ARSegment.StartPos Is Nothing Or ARSegment.SlutPos Is Nothing Then
            Else
                If _Interpolate Then
                    If AutorouteShared.RaiseActionEvents Then
                    End If
                    ' Each segment gets its own time: STD plus the travel minutes from ADEP to
                    ' this segment's start.
                    Ret = _AutorouteStartData.STD.AddMinutes(_AutorouteStartData.ADEP.Position.GCTimeToPos(ARSegment.StartPos, _AutorouteStartData.Speed))
                Else
                    ' Without interpolation, the time is the same snapped time for every segment.
                    Ret = GetCALVELIAWindTime(_AutorouteStartData)
                End If
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
        Return Ret
    End Function
    ''' <summary>
    ''' Returns the start data's flight level unchanged when interpolating, otherwise the nearest
    ''' fixed level from GetESADFL.
    ''' </summary>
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
    Friend Function GetCALVELIAController() As CALVELIAController
        If _CALVELIACtrl Is Nothing Then
            ' The directory and interpolation flag in effect at the first call are the ones the
            ' controller keeps.
            _CALVELIACtrl = New CALVELIAController(_DMIDir, _Interpolate)
        End If
        Return _CALVELIACtrl
    End Function
    ''' <summary>
    ''' Both endpoints must be set, because CalcCALVELIADist reads their coordinates directly. A
    ''' zero result is kept here, with no great-circle fallback.
    ''' </summary>
    Overrides Sub CalcDist(ByVal ARSegment As clsAutoRouteSegment)
        Try
            CalcCALVELIADist(ARSegment, GetFL, GetETO(ARSegment))
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub
    Friend Sub CalcCALVELIADist(ByVal ARSegment As clsAutoRouteSegment, ByVal FL As Integer, ByVal ETO As Date)
        Dim CALVELIAElement As clsCALVELIA
        Try
            CALVELIAElement = New clsCALVELIA(ARSegment.StartPos.Latitude, ARSegment.SlutPos.Latitude, _
                                      ARSegment.StartPos.Longitude, ARSegment.SlutPos.Longitude, FL, ETO, _
                                      _AutorouteStartData.Speed)
            GetCALVELIAController.CalculateCALVELIA(CALVELIAElement)
            ' Whatever value the controller leaves in the element, including zero, overwrites
            ' Dist.
            ARSegment.Dist = CALVELIAElement.CALVELIA
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Pairs segments with elements by position, relying on GetCALVELIAElements walking the same
    ''' Values order. A segment skipped for a missing endpoint shortens the element list, and the
    ''' count check below then throws instead of mispairing.
    ''' </summary>
    Overrides Sub CalcDist(ByVal ARSegmentList As Dictionary(Of String, clsAutoRouteSegment))
        Dim CALVELIAElementList As New List(Of clsCALVELIA)
        Try
            Dim ARSegmentValues As New List(Of clsAutoRouteSegment)(ARSegmentList.Values)
            CALVELIAElementList = GetCALVELIAElements(ARSegmentList)
            CalcCALVELIADist(CALVELIAElementList)
            If ARSegmentValues.Count = CALVELIAElementList.Count Then
                For i As Integer = 0 To CALVELIAElementList.Count - 1
                    ' NAT and SRS segments still have an element calculated, but their Dist is
                    ' left untouched.
                    If ARSegmentValues(i).Type = ASType.NAT Or ARSegmentValues(i).Type = ASType.SRS Then
                    Else
                        ARSegmentValues(i).Dist = CALVELIAElementList(i).CALVELIA
                        ' A zero CALVELIA is replaced by the great-circle distance.
                        If ARSegmentValues(i).Dist = 0 Then
                            ARSegmentValues(i).Dist = ARSegmentValues(i).StartPos.GCDistanceTo(ARSegmentValues(i).SlutPos)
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
    ''' <summary>
    ''' Resolves the flight level, and in non-interpolated mode the single snapped time, once before
    ''' the loop. An empty dictionary returns an empty list and raises no events.
    ''' </summary>
    Private Function GetCALVELIAElements(ByRef ARSegmentList As Dictionary(Of String, clsAutoRouteSegment)) As List(Of clsCALVELIA)
        Dim ETO As Date
        Dim ESADFL As Integer
        Dim CALVELIAElementList As New List(Of clsCALVELIA)
        Dim NewCALVELIA As clsCALVELIA
        Try
            If ARSegmentList.Count > 0 Then
                If _Interpolate Then
                    If AutorouteShared.RaiseActionEvents Then
                        RaiseEvent DistCalc_Action("Calculating CALVELIA distances")
                    End If
                    ESADFL = _AutorouteStartData.Flightlevel
                Else
                    If AutorouteShared.RaiseActionEvents Then
                        RaiseEvent DistCalc_Action("Calculating CALVELIA distances")
                    End If
                    If AutorouteShared.RaiseActionEvents Then
                        RaiseEvent DistCalc_Action("Finding ESADFL from FlightLevel: " & _AutorouteStartData.Flightlevel)
                    End If
                    ESADFL = GetESADFL(_AutorouteStartData.Flightlevel)
                    If AutorouteShared.RaiseActionEvents Then
                        RaiseEvent DistCalc_Action("ESADFL found: " & ESADFL)
                    End If
                    ETO = GetCALVELIAWindTime(_AutorouteStartData)
                    If AutorouteShared.RaiseActionEvents Then
                        RaiseEvent DistCalc_Action("ETO found: " & ETO.ToShortDateString & " " & ETO.ToShortTimeString)
                    End If
                End If
                For Each ARSegment As clsAutoRouteSegment In ARSegmentList.Values
                    If ARSegment.StartPos Is Nothing Or ARSegment.SlutPos Is Nothing Then
                    Else
                        If _Interpolate Then
                            ' This replaces the shared ETO for each segment, so the time follows
                            ' that segment's start position.
                            ETO = _AutorouteStartData.STD.AddMinutes(_AutorouteStartData.ADEP.Position.GCTimeToPos(ARSegment.StartPos, _AutorouteStartData.Speed))
                        End If
                        NewCALVELIA = New clsCALVELIA(ARSegment.StartPos.Latitude, ARSegment.SlutPos.Latitude, _
                                                ARSegment.StartPos.Longitude, ARSegment.SlutPos.Longitude, ESADFL, ETO, _
                                                _AutorouteStartData.Speed)
                        CALVELIAElementList.Add(NewCALVELIA)
                    End If
                Next
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
        Return CALVELIAElementList
    End Function
    ''' <summary>
    ''' One batch call fills each element's CALVELIA, which the caller then reads.
    ''' </summary>
    Private Sub CalcCALVELIADist(ByVal CALVELIAElementList As List(Of clsCALVELIA))
        Try
            ' One batch call covers every element in the list, instead of one controller call per
            ' segment.
            GetCALVELIAController.CalculateCALVELIA(CALVELIAElementList)
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub
End Class
