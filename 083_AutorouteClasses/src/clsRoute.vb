' Keeps a flight route as two ordered segment lists: RouteStart, the leading part, and
' RouteSegments, the editable body, along with the departure and destination airports.
' RouteDistance is a running total. AddSegment, AddSegments, RemoveAt and RemoveLast adjust it one
' step at a time, while CalculateDistance rebuilds it from both lists. ToString and ToDataSet read
' RouteStart first and then RouteSegments, writing out each segment's end point. ToDataSet merges
' consecutive segments on the same airway into one row through InitDSRoute and AddToRouteDS. Most
' members catch exceptions, hand them to ErrorHandler, and return 0, False or Nothing instead of
' throwing.
Option Explicit On
Option Strict On

Imports SelnoTix.Legacy
Imports AutorouteFunctions
Imports SelnoTix.Legacy.NavItems
Imports SelnoTix.Legacy.Navigation


Public Class clsRoute
    Implements IDisposable

#Region "Variables"

    ''' <summary>
    ''' The body of the route, and the only list that the add, remove, reverse and lookup methods
    ''' work on. It starts as an empty list, so those methods also work after the parameterless
    ''' constructor.
    ''' </summary>
    Private pRouteSegments As List(Of clsAutoRouteSegment) = New List(Of clsAutoRouteSegment)
    ''' <summary>
    ''' Segments that come before the body. CalculateDistance counts them, and ToString and
    ''' ToDataSet write them first, but Count, IndexOf, Reverse and the add and remove methods never
    ''' touch them.
    ''' </summary>
    Private pRouteStart As List(Of clsAutoRouteSegment) = New List(Of clsAutoRouteSegment)

    Private pAdep As clsAPT
    Private pDest As clsAPT
    ''' <summary>
    ''' Set only by the full constructor. Clone copies it; every other path leaves it Nothing.
    ''' </summary>
    Private pDepPoint As String
    ''' <summary>
    ''' Copied from Dest.Position when a destination is given, and used by DistanceToDest as the
    ''' target of the great-circle measurement.
    ''' </summary>
    Private pEndPosition As clsPosition
    Private pEndPointId As String

#End Region

#Region "Properties"

    Public ReadOnly Property RouteSegments() As List(Of clsAutoRouteSegment)
        Get
            ' Returns the list itself, not a copy, so callers who edit it directly bypass the
            ' RouteDistance upkeep and must call CalculateDistance afterwards.
            Return Me.pRouteSegments
        End Get
    End Property

    Public ReadOnly Property RouteStart() As List(Of clsAutoRouteSegment)
        Get
            Return Me.pRouteStart
        End Get
    End Property

    ''' <summary>
    ''' Reading Departure Airport Name, ,X,Y,LEVEL (flight level in QNHcorr)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Adep() As clsAPT
        Get
            Return Me.pAdep
        End Get
    End Property

    ''' <summary>
    ''' Reading Destination Airport Name, ,X,Y,LEVEL (flight level in QNHcorr)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Dest() As clsAPT
        Get
            Return Me.pDest
        End Get
    End Property

    Public ReadOnly Property EndPosition As clsPosition
        Get
            Return Me.pEndPosition
        End Get
    End Property

    ''' <summary>
    ''' Returns the depature point
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Deppoint() As String
        Get
            Return Me.pDepPoint
        End Get
    End Property


    ''' <summary>
    ''' Kept up to date step by step rather than recomputed, so it is only correct while every
    ''' change goes through this class's methods or CalculateDistance.
    ''' </summary>
    Public Property RouteDistance As Double

    ''' <summary>
    ''' Nothing here sets it to True; the remove methods reset it to False.
    ''' </summary>
    Public Property Complete As Boolean

    Public Property IsArrivalRoute As Boolean

    Public Property Id As String

    Public Property Via As String

    Public Property Flightlevel As Integer

    Public Property ATCFlightlevel As Integer

    Public Property ATCRoute As String

    Public Property ErrorString As String
#End Region

#Region "Constructors"

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Keeps the given RouteStart list by reference, leaves RouteSegments empty and RouteDistance
    ''' at 0, and leaves EndPosition Nothing when Dest is Nothing.
    ''' </summary>
    Public Sub New(ByVal Adep As clsAPT, ByVal RouteStart As List(Of clsAutoRouteSegment), ByVal Dest As clsAPT)
        pAdep = Adep
        pRouteStart = RouteStart
        pDest = Dest
        If Dest IsNot Nothing Then
            pEndPosition = Dest.Position
        End If
    End Sub

    ''' <summary>
    ''' RouteStart stays an empty list and both airports stay Nothing, so the computed distance is
    ''' just the sum of the given segments.
    ''' </summary>
    Public Sub New(ByVal RouteSegments As List(Of clsAutoRouteSegment))
        pRouteSegments = RouteSegments
        CalculateDistance()
    End Sub

    ''' <summary>
    ''' Chains to the airport constructor, then takes RouteDistance as given without recalculating.
    ''' Clone relies on this to carry over the total unchanged.
    ''' </summary>
    Public Sub New(ByVal Adep As clsAPT, ByVal Deppoint As String, ByVal RouteSegments As List(Of clsAutoRouteSegment), ByVal Dest As clsAPT,
                   ByVal RouteDistance As Double, ByVal RouteStart As List(Of clsAutoRouteSegment), ByVal IsArrivalRoute As Boolean, ByVal Via As String)
        Me.New(Adep, RouteStart, Dest)
        Me.pRouteSegments = RouteSegments
        Me.RouteDistance = RouteDistance
        Me.pDepPoint = Deppoint
        Me.IsArrivalRoute = IsArrivalRoute
        Me.Via = Via
    End Sub
#End Region

#Region "Methods"
    ''' <summary>
    ''' Rebuilds the total from zero over both lists. For example, a RouteStart Dist of 12 and
    ''' segment Dists of 30 and 45 give 87. If a list is Nothing, the exception is caught and the
    ''' total keeps whatever had been summed before the failure.
    ''' </summary>
    Public Sub CalculateDistance()
        Try
            Me.RouteDistance = 0
            Dim ASeg As clsAutoRouteSegment
            For i As Integer = 0 To Me.RouteStart.Count - 1
                ASeg = CType(Me.RouteStart(i), clsAutoRouteSegment)
                RouteDistance = RouteDistance + ASeg.Dist
            Next
            For i As Integer = 0 To Me.RouteSegments.Count - 1
                ASeg = CType(RouteSegments(i), clsAutoRouteSegment)
                RouteDistance = RouteDistance + ASeg.Dist
            Next
        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The great-circle distance from the last segment's SlutPos to EndPosition is cached on that
    ''' segment. A stored 0.0 counts as not yet computed, so a true zero is recalculated on every
    ''' call. With no segments the result is 0.
    ''' </summary>
    Public Function DistanceToDest() As Double
        Try
            Dim Seg As clsAutoRouteSegment = Me.GetLastSegment

            If Seg IsNot Nothing Then
                If Seg.DistanceToDest = 0.0 Then
                    Seg.DistanceToDest = Seg.SlutPos.GCDistanceTo(Me.EndPosition)
                End If

                Return Seg.DistanceToDest
            Else
                Return 0
            End If

        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Adds Segment at end of Routestring
    ''' </summary>
    ''' <param name="Segment"></param>
    ''' <remarks></remarks>
    Public Sub AddSegment(ByVal Segment As clsAutoRouteSegment)
        Try
            ' A segment that starts and ends at the same id is dropped silently and adds nothing
            ' to the distance.
            If Segment.StartId = Segment.SlutId Then
                Exit Sub
            End If
            Me.RouteSegments.Add(Segment)
            Me.RouteDistance = Me.RouteDistance + Segment.Dist
        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike AddSegment, this skips the same-id check and appends every segment, adding its Dist
    ''' to the total.
    ''' </summary>
    Public Sub AddSegments(ByVal SegmentList As List(Of clsAutoRouteSegment))
        Try
            Dim ASeg As clsAutoRouteSegment
            For Each ASeg In SegmentList
                Me.RouteSegments.Add(ASeg)
                Me.RouteDistance = Me.RouteDistance + ASeg.Dist
            Next
        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Sub

    Public Function Count() As Integer
        Try
            ' Counts only the body; RouteStart segments are not included.
            Return Me.RouteSegments.Count
        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Only the order of the body changes. Each segment keeps its own StartId and SlutId, and
    ''' RouteDistance needs no update because a sum does not depend on order.
    ''' </summary>
    Public Sub Reverse()
        Try
            Me.RouteSegments.Reverse()
        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Matches by Id rather than by reference and returns the first matching index, or -1 when none
    ''' matches or the list is Nothing. On an exception it returns 0.
    ''' </summary>
    Public Function IndexOf(ByVal ARSegment As clsAutoRouteSegment) As Integer

        Dim RetVal As Integer = -1
        Try

            If Me.RouteSegments IsNot Nothing Then

                For i As Integer = 0 To Me.RouteSegments.Count - 1
                    If Me.RouteSegments(i).Id = ARSegment.Id Then
                        RetVal = i
                        Exit For
                    End If
                Next
            End If
            Return RetVal
        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
            Return 0
        End Try

    End Function

    Public Sub RemoveAt(ByVal Index As Integer)
        Try
            ' An index out of range is ignored. The Dist is subtracted before removal, while the
            ' segment can still be read.
            If Me.RouteSegments.Count > Index And Index >= 0 Then
                Me.RouteDistance = Me.RouteDistance - Me.RouteSegments(Index).Dist
                Me.RouteSegments.RemoveAt(Index)
                Me.Complete = False
            End If
        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Sub

    Public Sub RemoveLast()
        Try
            ' There is no range check here. On an empty list the index is -1, and the resulting
            ' exception is caught with nothing changed.
            Dim index As Integer = Me.RouteSegments.Count - 1
            Me.RouteDistance = Me.RouteDistance - Me.RouteSegments(index).Dist
            Me.RouteSegments.RemoveAt(index)
            Me.Complete = False
        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Removes Range form Routesegments
    ''' </summary>
    ''' <param name="Index"></param>
    ''' <param name="Length"></param>
    ''' <remarks></remarks>
    Public Sub RemoveRange(ByVal Index As Integer, ByVal Length As Integer)
        Try
            ' Removes at the same Index each time because every removal shifts later items down.
            ' For example, Index 2 with Length 3 removes the items originally at 2, 3 and 4. Calls
            ' beyond the end of the list fall into RemoveAt's range check and do nothing, and a
            ' Length of 0 or less removes nothing.
            For i As Integer = 1 To Length
                Me.RemoveAt(Index)
            Next
        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Sub

    Public Function GetSegment(ByVal Index As Integer) As clsAutoRouteSegment
        Try
            ' An invalid index is caught, and the method falls through to return Nothing.
            Return Me.RouteSegments(Index)
        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
        Return Nothing
    End Function

    Public Function GetLastSegment() As clsAutoRouteSegment
        Try
            If Me.RouteSegments.Count > 0 Then
                Return Me.RouteSegments(Me.RouteSegments.Count - 1)
            End If
        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' GetRange makes new lists that hold the same segment objects. Adding or removing segments on
    ''' the clone does not affect this route, but changes to a segment do, such as the levels set by
    ''' CheckCruiseTables or the DistanceToDest cache. Id, Complete, Flightlevel, ATCFlightlevel,
    ''' ATCRoute and ErrorString are not passed to the new route.
    ''' </summary>
    Public Function Clone() As clsRoute
        Dim RS As New List(Of clsAutoRouteSegment)
        Dim RSF As New List(Of clsAutoRouteSegment)
        Dim R As clsRoute
        Try
            If RouteSegments.Count > 0 Then
                RS = RouteSegments.GetRange(0, RouteSegments.Count)
            End If
            If Me.RouteStart.Count > 0 Then
                RSF = Me.RouteStart.GetRange(0, Me.RouteStart.Count)
            End If
            R = New clsRoute(Me.Adep, Me.Deppoint, RS, Me.Dest, Me.RouteDistance, RSF, Me.IsArrivalRoute, Me.Via)

            Return R
        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Produces the Adep id followed by the SlutId of every RouteStart and RouteSegments entry,
    ''' separated by commas. For example, Adep A, a RouteStart ending at P1 and segments ending at
    ''' P2 and P3 give "A, P1, P2, P3". The first segment's start point is never listed.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim vBuilder As New System.Text.StringBuilder
        Dim vSeg As clsAutoRouteSegment
        Dim vText As String

        Try

            If Me.Adep IsNot Nothing Then
                Try
                    vBuilder.AppendFormat("{0}, ", Me.Adep.Id)
                Catch
                End Try
            End If

            For idx As Integer = 0 To RouteStart.Count - 1
                vSeg = CType(Me.RouteStart(idx), clsAutoRouteSegment)
                If vSeg IsNot Nothing Then
                    ' Each RouteStart entry has its own Try, so a failing entry is skipped alone.
                    ' The body loop below has no such guard, and a failure there ends the whole
                    ' method with Nothing.
                    Try
                        vText = vSeg.SlutId
                        vBuilder.AppendFormat("{0}, ", vText)
                    Catch
                    End Try
                End If
            Next

            For idx As Integer = 0 To RouteSegments.Count - 1
                vSeg = CType(Me.RouteSegments(idx), clsAutoRouteSegment)
                If vSeg IsNot Nothing Then
                    vText = vSeg.SlutId
                    vBuilder.AppendFormat("{0}, ", vText)
                End If
            Next

            'ta bort den sista kommat
            If vBuilder.Length >= 2 Then
                ' Strips the trailing ", ". The length guard covers a route with no Adep and no
                ' segments, which then returns an empty string.
                vBuilder.Remove(vBuilder.Length - 2, 2)
            End If

            Return vBuilder.ToString
        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Sees if a segment is part of the Routesegments
    ''' </summary>
    ''' <param name="Segment"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Contains(ByVal Segment As clsAutoRouteSegment) As Boolean
        ' Compares by Id and looks only at RouteSegments. A Nothing argument gives False.
        Dim Retval As Boolean = False
        Try
            If Segment IsNot Nothing Then
                For Each ASeg As clsAutoRouteSegment In Me.RouteSegments
                    If ASeg.Id = Segment.Id Then
                        Retval = True
                        Exit For
                    End If
                Next
            End If
            Return Retval
        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
        Return False
    End Function


    ''' <summary>
    ''' Same Id comparison as Contains, but over RouteStart only.
    ''' </summary>
    Public Function RouteStartContains(ByVal Segment As clsAutoRouteSegment) As Boolean
        Dim Retval As Boolean = False
        Try
            If Segment IsNot Nothing Then

                For Each ASeg As clsAutoRouteSegment In Me.RouteStart
                    If ASeg.Id = Segment.Id Then
                        Retval = True
                        Exit For
                    End If
                Next
            End If
            Return Retval
        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
        Return False
    End Function

    Public Sub InsertStartRoute(ByVal StartRoute As clsRoute)
        Try
            ' Only the other route's RouteSegments are put in front, not its RouteStart. The
            ' segment objects become shared between both routes. The distance is then rebuilt from
            ' both lists rather than added to.
            Me.RouteSegments.InsertRange(0, StartRoute.RouteSegments)
            Me.CalculateDistance()
        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' After this, nearly every member hits a null reference that its handler catches and turns
        ' into a default value, such as Count returning 0.
        Me.pRouteSegments = Nothing
        Me.pRouteStart = Nothing
    End Sub

    ''' <summary>
    ''' Reads segments from the Route argument, but takes the starting levels from this instance's
    ''' Flightlevel and ATCFlightlevel. Each row carries the level of the segment before it, because
    ''' the levels are updated only after the row is written. So the first row gets the route's
    ''' levels, and the next row gets the first segment's levels.
    ''' </summary>
    Public Function ToDataSet(ByVal Route As clsRoute) As DataSet
        Dim vAwy As String
        Dim vPoint As String

        Dim vDataSet As DataSet
        Dim vMessageBuilder As New System.Text.StringBuilder()
        Try
            vDataSet = Me.InitDSRoute

            vDataSet.Clear()

            Dim vFlightLevel, vATCFlightlevel As Integer
            Dim vAwyStart As String
            Dim vShowAwy As Boolean
            Dim vSegment As clsAutoRouteSegment

            vFlightLevel = Me.Flightlevel
            vATCFlightlevel = Me.ATCFlightlevel
            vAwyStart = ""

            'Add Points in RouteStart
            For Ix As Integer = 0 To Route.RouteStart.Count - 1
                vSegment = CType(Route.RouteStart(Ix), clsAutoRouteSegment)

                vPoint = vSegment.SlutId

                ' Labels: PointType uses the segment's Airway and keeps the previous label when
                ' Airway is Nothing. For SRS, "0" becomes "SRS", a value starting with "RAD" is
                ' kept as it is, any other value becomes "SRS-" plus the Airway, and Nothing
                ' becomes "SRS". NAT becomes "NAT-start-end", so every NAT segment gets its own
                ' row. All other types become "DCT".
                If vSegment.Type = ASType.PointType Then
                    If vSegment.Airway IsNot Nothing Then
                        vAwy = vSegment.Airway
                    End If
                ElseIf vSegment.Type = ASType.SRS Then
                    If vSegment.Airway IsNot Nothing Then
                        If vSegment.Airway = "0" Then
                            vAwy = "SRS"
                        ElseIf vSegment.Airway.StartsWith("RAD") Then
                            vAwy = vSegment.Airway
                        Else
                            vAwy = "SRS-" + vSegment.Airway
                        End If
                    Else
                        vAwy = "SRS"
                    End If
                ElseIf vSegment.Type = ASType.NAT Then
                    vAwy = "NAT-" + vSegment.StartId + "-" + vSegment.SlutId
                Else
                    vAwy = "DCT"
                End If

                ' An empty previous label means this is the first entry, so it is always shown.
                If vAwyStart = "" Then
                    vShowAwy = True
                Else
                    If vAwy = vAwyStart Then
                        vShowAwy = False
                    Else
                        vShowAwy = True
                    End If
                End If

                If vShowAwy Then
                    Me.AddToRouteDS(vDataSet, vAwy, vPoint, vFlightLevel.ToString, vATCFlightlevel.ToString)
                End If

                vAwyStart = vAwy

                vFlightLevel = vSegment.Flightlevel
                vATCFlightlevel = vSegment.ATCFlightlevel
            Next

            'Add points in routesegments
            For Ix As Integer = 0 To Route.RouteSegments.Count - 1
                vSegment = CType(Route.RouteSegments(Ix), clsAutoRouteSegment)

                vPoint = vSegment.SlutId

                If vSegment.Type = ASType.PointType Then
                    If vSegment.Airway IsNot Nothing Then
                        vAwy = vSegment.Airway
                    End If
                ElseIf vSegment.Type = ASType.SRS Then
                    If vSegment.Airway IsNot Nothing Then
                        If vSegment.Airway = "0" Then
                            vAwy = "SRS"
                        ElseIf vSegment.Airway.StartsWith("RAD") Then
                            vAwy = vSegment.Airway
                        Else
                            vAwy = "SRS-" + vSegment.Airway
                        End If
                    Else
                        vAwy = "SRS"
                    End If
                ElseIf vSegment.Type = ASType.NAT Then
                    vAwy = "NAT-" + vSegment.StartId + "-" + vSegment.SlutId
                Else
                    vAwy = "DCT"
                End If

                ' vAwyStart carries over from the RouteStart loop, so a body segment on the same
                ' airway as the last RouteStart entry extends that row.
                If vAwyStart = "" Then
                    vShowAwy = True
                Else
                    If vAwy = vAwyStart Then
                        vShowAwy = False
                    Else
                        vShowAwy = True
                    End If
                End If

                If vShowAwy Then
                    ' Example: A to B on UN1, then B to C on UN1, then C to D by DCT. This first
                    ' writes the row (UN1, B), then overwrites its point to C, then adds (DCT, D).
                    ' Each row therefore ends where the route leaves that airway.
                    Me.AddToRouteDS(vDataSet, vAwy, vPoint, vFlightLevel.ToString, vATCFlightlevel.ToString)
                Else
                    'Update the existing row
                    vDataSet.Tables(0).Rows(vDataSet.Tables(0).Rows.Count - 1).Item(1) = vPoint
                End If

                vAwyStart = vAwy

                vFlightLevel = vSegment.Flightlevel
                vATCFlightlevel = vSegment.ATCFlightlevel
            Next


            Return vDataSet
        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Columns are addressed by position elsewhere: 0 is Awy, 1 is Point, 2 is FL and 3 is ATCFL.
    ''' Reordering them would break ToDataSet and AddToRouteDS. Restriction is never filled by this
    ''' class.
    ''' </summary>
    Public Function InitDSRoute() As DataSet
        Try
            Dim DS As New Data.DataSet
            Dim DT As New Data.DataTable

            DT.Columns.Add("Awy", GetType(String))
            DT.Columns.Add("Point", GetType(String))
            DT.Columns.Add("FL", GetType(String))
            DT.Columns.Add("ATCFL", GetType(String)).ColumnMapping = Data.MappingType.Hidden
            DT.Columns.Add("Restriction", GetType(Integer)).ColumnMapping = Data.MappingType.Hidden

            DS.Tables.Add(DT)

            Return DS
        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
        Return Nothing
    End Function

    Public Sub AddToRouteDS(ByVal DS As DataSet, ByVal Awy As String, ByVal Point As String, ByVal Flightlevel As String, ByVal ATCFL As String)
        Try
            ' Skips a point equal to the Point of the last row, so the same fix is never written
            ' twice in a row. The new row's Restriction stays null.
            If DS.Tables(0).Rows.Count > 0 AndAlso DS.Tables(0).Rows(DS.Tables(0).Rows.Count - 1).Item(1).ToString() = Point Then
            Else
                Dim newRow As DataRow = DS.Tables(0).NewRow()

                newRow(0) = Awy
                newRow(1) = Point
                newRow(2) = Flightlevel
                newRow(3) = ATCFL
                DS.Tables(0).Rows.Add(newRow)
            End If
        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Walks the body once, carrying one level pair that starts from the first nonzero levels and
    ''' is written onto every segment. The carried pair is snapped with
    ''' GetNearestFlightlevelInCruiseTable only when a segment belongs to a cruise table outside the
    ''' current set. In practice all segments get the first segment's levels, adjusted at each
    ''' change of table.
    ''' </summary>
    Public Sub CheckCruiseTables()

        Dim vCruiseTableList As New List(Of String)

        Dim vFLL As Integer
        Dim vATCFLL As Integer

        Try

            For Each s As clsAutoRouteSegment In Me.RouteSegments

                ' Zero counts as unset, so leading segments with level 0 let the first nonzero
                ' level seed the pair. Those leading segments are then overwritten with that level
                ' below.
                If vFLL = 0 Then
                    vFLL = s.Flightlevel
                    'vFLL=is the first level set in the loop
                End If

                If vATCFLL = 0 Then
                    vATCFLL = s.ATCFlightlevel
                    'vATCFLL is the first level set in the loop
                End If


                ' Each segment's cruise table names are found once and cached on the segment. A
                ' segment that already has a list, even an empty one, is not searched again.
                If s.CruiseTables Is Nothing Then
                    s.CruiseTables = New List(Of String)

                    'Check Cruisetables
                    For Each vct As String In PPSData.FastroutingData.RouteData.CruiseTableList.Keys
                        'Finds Startpoint in Cruisetable
                        If PPSData.FastroutingData.RouteData.CruiseTableList(vct).IndexOf("/" & s.StartId & "/") >= 0 Then
                            s.CruiseTables.Add(vct)
                        End If
                    Next

                End If

                'If the route is only in one Cruisetable change the levels
                If s.CruiseTables.Count <> 0 Then
                    If s.CruiseTables.Count = 1 Then
                        'Check if CruiseTable is already added
                        If vCruiseTableList.Count = 0 Then
                            vCruiseTableList.Add(s.CruiseTables(0))
                        Else
                            'If it is not in the list set the levels
                            If Not vCruiseTableList.Contains(s.CruiseTables(0)) Then
                                vFLL = PPSData.FastroutingData.RouteData.GetNearestFlightlevelInCruiseTable(vFLL, s.CruiseTables(0))
                                vATCFLL = PPSData.FastroutingData.RouteData.GetNearestFlightlevelInCruiseTable(vATCFLL, s.CruiseTables(0))
                                vCruiseTableList.Clear()
                                vCruiseTableList.Add(s.CruiseTables(0))
                            End If
                        End If
                    ElseIf s.CruiseTables.Count > 1 Then

                        'Check if CruiseTable is already added
                        If vCruiseTableList.Count = 0 Then
                            vCruiseTableList.Add(s.CruiseTables(0))
                        Else
                            'If it is not in the list set the levels
                            For Each vCT As String In s.CruiseTables
                                If Not vCruiseTableList.Contains(vCT) Then
                                    vFLL = PPSData.FastroutingData.RouteData.GetNearestFlightlevelInCruiseTable(vFLL, vCT)
                                    vATCFLL = PPSData.FastroutingData.RouteData.GetNearestFlightlevelInCruiseTable(vATCFLL, vCT)
                                    'Replace the list of CruiseTables with the segment's list
                                    vCruiseTableList.Clear()
                                    vCruiseTableList.AddRange(s.CruiseTables)
                                End If
                            Next
                        End If
                    End If
                End If

                ' The carried levels are written back onto the segment objects, and these may be
                ' shared with clones or with routes merged through InsertStartRoute.
                If s.Flightlevel <> vFLL Then
                    s.Flightlevel = vFLL
                End If
                If s.ATCFlightlevel <> vATCFLL Then
                    s.ATCFlightlevel = vATCFLL
                End If
            Next
        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try

    End Sub
#End Region

End Class
