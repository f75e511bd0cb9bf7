' Decides whether a conditional-route airway segment is open for a flight, using the route's start
' data and the CDR records that NavigationDataHelper returns for the departure time. CDRClosure is
' the entry point: it checks that the segment's airway is a CDR airway and fetches that airway's
' records. It keeps those whose route string holds the segment's two points in flight order and
' whose level band contains the flight level. It then turns each kept record's category or
' time-dependent state into a numeric code. CDRClosure reads the start data passed to it, not the
' one held by the instance.
Imports SelnoTix.Legacy.AutorouteClasses
Imports SelnoTix.Legacy.Navigation
Imports SelnoTix.Legacy.NavItems
Imports SelnoTix.NavigationDatabase.Entity
Imports SelnoTix.NavigationDataManager

Public Class CDRHandler
#Region "Properties"
    Private _AutorouteStartData As clsAutorouteStartData
    Public ReadOnly Property AutorouteStartData As clsAutorouteStartData
        Get
            Return _AutorouteStartData
        End Get
    End Property
    Private _NavDataHelperInstance As NavigationDataHelper
    Public ReadOnly Property NavDataHelperInstance As NavigationDataHelper
        Get
            Return _NavDataHelperInstance
        End Get
    End Property
#End Region
    Public Sub New(autorouteStartData As clsAutorouteStartData, navDataHelperInstance As NavigationDataHelper)
        _AutorouteStartData = autorouteStartData
        _NavDataHelperInstance = navDataHelperInstance
    End Sub
    ''' <summary>
    ''' Returns -1 when a matching record marks the segment closed and 2 when a category 2 record
    ''' applies with weekend routes enabled. It returns 0 when the segment is open, no record
    ''' matches or the airway is not CDR, since an unassigned Integer and Nothing both become 0.
    ''' Each matching record overwrites the result, so the last match wins. IsReverse swaps the
    ''' waypoint names and the point whose passing time is estimated.
    ''' </summary>
    Friend Function CDRClosure(ByVal AutorouteStartData As clsAutorouteStartData, ByVal airwaySegment As EAirwaySegment, Optional ByVal IsReverse As Boolean = False) As Integer
        'airwaySegment is assumed to be CDR
        Dim CDR2Closed As String
        Dim fromWaypoint, toWaypoint As String
        If IsSegmentCDR(airwaySegment) = True Then
            fromWaypoint = airwaySegment.FromIdentifier
            toWaypoint = airwaySegment.ToIdentifier
            If IsReverse = True Then
                fromWaypoint = airwaySegment.ToIdentifier
                toWaypoint = airwaySegment.FromIdentifier
            End If
            Dim CDRData = CDRClosureGetData(AutorouteStartData.ADEP, AutorouteStartData.DEST, AutorouteStartData.STD, airwaySegment)
            For Each CDR In CDRData
                ' A record applies only if the from-waypoint precedes the to-waypoint in its route
                ' and the flight level lies in Min to Max inclusive; Min 100 and Max 300 accept
                ' levels 100 through 300.
                If PointsOnCDR(fromWaypoint, toWaypoint, CDR) = True AndAlso CDR.Min <= AutorouteStartData.Flightlevel AndAlso CDR.Max >= AutorouteStartData.Flightlevel Then
                    ' Branches are tried in this order, so a category 1 record is never closed by
                    ' the CDR2Closed flag, and category 2 with UseWeekendRoutes takes precedence
                    ' over CDR2Closed.
                    If CDR.CDR_Cat = "1" Then
                        CDR2Closed = "1"
                    ElseIf CDR.CDR_Cat = "2" AndAlso AutorouteStartData.UseWeekendRoutes = True Then
                        CDR2Closed = "2"
                    ElseIf (CDR.CDR_Cat = "2" Or CDR.CDR_Cat = "3") AndAlso AutorouteStartData.CDR2Closed = True Then
                        CDR2Closed = "0"
                    Else
                        ' The point entered first in flight direction is used. The great-circle
                        ' time from the departure airport at the planned speed, added as minutes
                        ' to STD, gives the moment whose state is read.
                        Dim pos As New clsPosition(airwaySegment.From.Position.Latitude, airwaySegment.From.Position.Longitude)
                        If IsReverse Then
                            pos = New clsPosition(airwaySegment.To.Position.Latitude, airwaySegment.To.Position.Longitude)
                        End If
                        Dim dst = AutorouteStartData.ADEP.Position.GCTimeToPos(pos, AutorouteStartData.Speed)
                        Dim dt = AutorouteStartData.STD.AddMinutes(dst)
                        CDR2Closed = CDR.GetState(dt)
                        ' A time-based state of "0" becomes "1" and so returns 0, while a state of
                        ' "3" still returns -1 below.
                        If CDR2Closed = "0" Then
                            CDR2Closed = "1"
                        End If
                    End If
                    ' Empty or non-numeric gives 0, "0" and "3" give -1, "1" gives 0, and any
                    ' other number is returned as is, e.g. "2" returns 2.
                    If String.IsNullOrEmpty(CDR2Closed) = True OrElse IsNumeric(CDR2Closed) = False Then
                        CDRClosure = Nothing
                    ElseIf CDR2Closed = "0" Or CDR2Closed = "3" Then
                        CDRClosure = -1
                    ElseIf CDR2Closed = "1" Then
                        CDRClosure = Nothing
                    Else
                        CDRClosure = CInt(CDR2Closed)
                    End If
                End If
            Next
        End If
    End Function
#Region "Private Functions"
    ''' <summary>
    ''' Returns the records valid for STD whose Air_Route_Id equals the segment's airway identifier,
    ''' or an empty list for a non-CDR airway; failures are rethrown with the original as inner
    ''' exception.
    ''' </summary>
    Private Function CDRClosureGetData(ByVal ADEP As clsAPT, ByVal DEST As clsAPT, ByVal STD As Date, ByVal FromSegment As EAirwaySegment) As List(Of clsCDRData)
        CDRClosureGetData = New List(Of clsCDRData)
        Try
            If NavDataHelperInstance.IsCDRAirway(FromSegment) Then
                Dim cdr = NavDataHelperInstance.GetCDRItems(STD).Where(Function(c) c.Air_Route_Id = FromSegment.Airway.Identifier)
                CDRClosureGetData.AddRange(NavDataHelperInstance.GetCDRItems(STD).Where(Function(c) c.Air_Route_Id = FromSegment.Airway.Identifier))
            End If
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function
    ''' <summary>
    ''' True only when both names occur enclosed in slashes and To comes after From: route
    ''' "/ABC/DEF/GHI/" gives True for ABC to GHI and False for GHI to ABC. Only the first
    ''' occurrence of each name is compared.
    ''' </summary>
    Private Function PointsOnCDR(ByVal FromPkt As String, ByVal ToPkt As String, ByVal CDR As clsCDRData) As Boolean
        PointsOnCDR = False
        Try
            If CDR.Route.IndexOf("/" & ToPkt & "/") >= 0 AndAlso CDR.Route.IndexOf("/" & FromPkt & "/") >= 0 AndAlso CDR.Route.IndexOf("/" & ToPkt & "/") > CDR.Route.IndexOf("/" & FromPkt & "/") Then
                PointsOnCDR = True
            End If
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function
    Private Function IsSegmentCDR(ByVal airwaySegment As EAirwaySegment) As Boolean
        Return NavDataHelperInstance.IsCDRAirway(airwaySegment)
    End Function
#End Region
End Class
