' Draws map overlays onto the shared Graphics g: ETOPS shapes, chart borders, opposite-direction
' NAT, AUSOTS and PACOTS tracks, and the legs of a route. Positions become screen points through
' FastroutingData.MapData.NewMapPoint. Each layer is gated by ViewHandler flags and by
' MapData.InsideMapArea checks. AUSOTS and PACOTS labels reserve their spot in the shared
' SRSLabelPoints dictionary, so the order in which tracks are drawn decides which label keeps its
' exact spot. Route drawing carries the end of the last leg from item to item, and SID/STAR
' availability comes from SIDSTARCSVList, which is loaded lazily. Most methods rethrow failures as
' a new Exception with a location text and the original as inner exception.
Option Strict On
Imports System.Drawing.Drawing2D
Imports SelnoTix.Domain.ASNAV
Imports ASInterfaces.UserInterfaces
Imports SelnoTix.Legacy.MapItems
Imports SelnoTix.Legacy.Navigation
Imports SelnoTix.Legacy.NavItems
Imports Map.Grb2Fastrouting
Imports PPSData
Imports PPSData.FastroutingData

Partial Public Class clsMap

    Implements IDisposable

#Region "Draw ETOPS"

    ''' <summary>
    ''' Picks the drawing by SubType, compared case-insensitively with the ETOPSType names. A
    ''' subtype that matches none of EROPS, ELOPS or CDA draws nothing, and so does a false
    ''' DrawEropsCircles flag.
    ''' </summary>
    Private Function DrawETOPSMapShape(MapShape As clsMapShape) As Boolean
        Try
            If ViewHandler.DrawEropsCircles Then
                If MapShape.SubType.ToUpper = ETOPSType.EROPS.ToString.ToUpper Then
                    'Region is voor LinePaths
                    Dim Region As Region = Me.GetRegion(MapShape)
                    ' The EROPS region is kept in the shared EropsRegions list after it is filled,
                    ' so unlike the CDA region it is not disposed here.
                    FastroutingData.DataLists.EropsRegions.Add(Region)
                    Me.FillRegionHatchBrush(Region, HatchStyle.Percent50, Color.Transparent, Colors.EropsCirclesColor)
                ElseIf MapShape.SubType.ToUpper = ETOPSType.ELOPS.ToString.ToUpper Then
                    'Path voor lijn
                    Dim Path As GraphicsPath = Me.GetPath(MapShape)
                    Me.DrawPath(Path, Color.Black)
                    ' The ELOPS path is only stroked and nothing keeps it, so it is released right
                    ' after drawing.
                    Path.Dispose()
                ElseIf MapShape.SubType.ToUpper = ETOPSType.CDA.ToString.ToUpper Then
                    'Region is voor LinePaths
                    Dim Region As Region = Me.GetRegion(MapShape)
                    ' CDA areas get the same 50% hatch over a transparent background as EROPS, but
                    ' in SeaGreen, and their region is not stored.
                    Me.FillRegionHatchBrush(Region, HatchStyle.Percent50, Color.Transparent, Color.SeaGreen)
                    Region.Dispose()
                End If
            End If
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

#End Region

#Region "Draw Border"

    Public Sub DrawBorderFromSQL()

        Try
            ' Gets the loader for StartData.BorderDataSet and passes it the start data's original
            ' bottom-left and top-right positions as the area to draw.
            Dim loader = BorderDataLoader.Instance(StartData.BorderDataSet)
            loader.DoDrawBorderFromSQL(StartData.OrigBLPos, StartData.OrigTRPos)
        Catch ex As Exception
            Throw New Exception("Map - clsMAP", ex)
        End Try

    End Sub

    Private Function DrawBorderShape(MapItem As clsMapItem) As Boolean
        Try
            ' CType throws InvalidCastException when the item holds anything other than a
            ' clsBorderShape, and that reaches the caller wrapped below.
            Dim BorderShape As clsBorderShape = CType(MapItem.Item, clsBorderShape)
            ' Overload resolution picks the clsBorderShape overload from the argument type, so
            ' this is not a recursive call.
            DrawBorderShape = DrawBorderShape(BorderShape)
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function


    Private Function DrawBorderShape(BorderShape As clsBorderShape) As Boolean
        Try
            'Verander via Viewhandler of grens getekend moet worden
            If ViewHandler.DrawChart OrElse ViewHandler.DrawChartLine Then
                ' When neither chart flag is on, nothing is converted and the function keeps its
                ' default result, False.
                Dim MapShape As clsMapShape = BorderData.GetMapShape(BorderShape)
                DrawBorderShape = DrawMapShape(MapShape)
            End If
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

    ''' <summary>
    ''' Draws a border shape as an outline, a fill, or both, following two independent ViewHandler
    ''' flags, and only when MapData accepts the shape as inside the map area.
    ''' </summary>
    Private Function DrawBorderMapShape(MapShape As clsMapShape) As Boolean

        Try
            If ViewHandler.DrawChart OrElse ViewHandler.DrawChartLine Then
                If MapData.InsideMapArea(MapShape) Then

                    If ViewHandler.DrawChartLine Then
                        Dim PointList As Point() = GetPointList(MapShape)
                        Using ChartPen As New Pen(Colors.ChartLineColor)
                            g.DrawPolygon(ChartPen, PointList)
                        End Using

                    End If

                    ' The fill is painted after the outline, so when both flags are on the fill is
                    ' drawn over the outline.
                    If ViewHandler.DrawChart Then
                        Dim PointList As Point() = GetPointList(MapShape)
                        Using ChartBrush As New SolidBrush(Colors.ChartColor)
                            g.FillPolygon(ChartBrush, PointList)
                        End Using

                    End If

                End If
            End If
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try


    End Function

#End Region

    '''  <summary>
    '''  Teken de tegenrichtingen voor Noorderlicht en Ankeruitgangen.
    '''  </summary>
    Private Sub DrawOppositeNAT()
        Try
            'Ophalen LineStrings
            Fastrouting_Action("Getting NAT Track data from NATOppositeSRSList")
            Dim SRSData As clsSRSData
            Dim Prev As clsMapPoint
            Dim nPoints As Integer = 0
            Dim NewPointsList() As Point
            ' Created once for all tracks and cleared per track, so the map-area check below tests
            ' only this track's positions.
            Dim PositionList As New List(Of clsPosition)
            Dim NewPoint As Point
            Dim SRSPoint As clsSRSData.clsSRSPoint
            Dim n As Integer = 0
            Dim PointMNPS As Integer

            ' Each item in NATOppositeSRSList is handled on its own. Its positions are collected,
            ' converted to screen points in NewPointsList at the same index as their SRS point,
            ' and the segments are drawn only if the whole track passes the map-area check.
            For Each IMapItem As clsMapItem In FastroutingData.DataLists.NATOppositeSRSList
                ' Prev is reset for each track so the distance check never compares against the
                ' last point of the previous track.
                Prev = Nothing
                If IMapItem IsNot Nothing AndAlso IMapItem.Item IsNot Nothing Then
                    n = 0
                    PositionList.Clear()
                    'Alleen objecttype clsSRSData kunnen verwerken.
                    SRSData = CType(IMapItem.Item, clsSRSData)
                    Fastrouting_Action(String.Format("Processing {0}", SRSData.Identifier))
                    If SRSData.SRSPoints IsNot Nothing Then
                        nPoints = SRSData.SRSPoints.Count
                        Fastrouting_Action(String.Format("NAT track has {0} points", nPoints.ToString))
                        ' One slot per SRS point keeps the indexes equal to those of SRSPoints.
                        ' Slots for points without a position keep the default Point(0, 0). With
                        ' zero points, ReDim gives an empty array and no segment is drawn.
                        ReDim NewPointsList(nPoints - 1)

                        If SRSData.IsMNPSTrack AndAlso SRSData.Identifier.ToUpper.StartsWith("NAT") Then
                            ' The label index lies near the middle of the track. CInt rounds half
                            ' to even, so 7 points give 3.5 → 4 → 3, 5 points give 2.5 → 2 (not
                            ' above 2, so kept), and 6 points give 3 → 2.
                            PointMNPS = CInt(nPoints / 2)
                            If (PointMNPS > 2) Then PointMNPS -= 1
                        End If

                        For index As Integer = 0 To SRSData.SRSPoints.Count - 1
                            SRSPoint = SRSData.SRSPoints.Item(index)
                            'maak een lijst met posities aan.
                            PositionList.Add(SRSPoint.Position)
                        Next
                        For index As Integer = 0 To SRSData.SRSPoints.Count - 1
                            SRSPoint = SRSData.SRSPoints.Item(index)
                            Dim drawPoint As Boolean = True
                            If SRSPoint.Position IsNot Nothing Then
                                'Onderzoek afstand posities
                                If Prev IsNot Nothing AndAlso SRSPoint.Position.GCDistanceTo(Prev.Position) > 1000 Then
                                    ' A point more than 1000 (in GCDistanceTo's units) from the
                                    ' last kept point is not converted. Prev stays unchanged, so
                                    ' that slot repeats the previous screen point and the jump
                                    ' becomes a zero-length segment.
                                    drawPoint = False
                                End If
                                If drawPoint Then
                                    Prev = FastroutingData.MapData.NewMapPoint(SRSPoint.Position)
                                End If
                                ' Prev cannot be Nothing here: for the first positioned point, the
                                ' distance check is skipped and Prev is set just above.
                                NewPointsList(n) = New Point(Prev.x, Prev.y)
                            End If
                            ' n advances for every point, with or without a position, so
                            ' NewPointsList stays aligned with SRSPoints.
                            n = n + 1
                        Next
                        If FastroutingData.MapData.InsideMapArea(PositionList) Then
                            ' Joins each point to the next one when both have a position. A track
                            ' of one point draws no segment.
                            Using TrackPen As New Pen(Colors.OppositeNATColor, 4)
                                For index As Integer = 0 To NewPointsList.Length - 2
                                    NewPoint = NewPointsList(index + 1)
                                    'Teken lijnstuk
                                    If SRSData.SRSPoints.Item(index).Position IsNot Nothing AndAlso SRSData.SRSPoints.Item(index + 1).Position IsNot Nothing Then
                                        g.DrawLine(TrackPen, NewPointsList(index), NewPoint)
                                    End If
                                Next
                            End Using
                            If (SRSData.IsMNPSTrack) AndAlso SRSData.Identifier.ToUpper.StartsWith("NAT") Then
                                'MNPS route, attach a label
                                Prev = FastroutingData.MapData.NewMapPoint(SRSData.SRSPoints.Item(PointMNPS).Position)
                                DrawLabel(New Point(Prev.x, Prev.y), SRSData.Identifier, CInt(LabelFont.Size), True, False, New Point(0, -15), Colors.OppositeTrackLabelColor)
                            End If
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            Throw New Exception("clsMap - DrawOppositeNAT", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Draws opposite AUSOTS tracks. It differs from DrawOppositeNAT in three ways: points without
    ''' a position are dropped instead of kept as slots, each segment is also checked on its own two
    ''' ends, and the label spot is reserved through GetUniqueLabelMapPoint.
    ''' </summary>
    Private Sub DrawOppositeAUSOTS()
        Dim SRSData As clsSRSData
        Dim Prev As clsMapPoint
        Dim nPoints As Integer = 0
        Dim MnpsPoint As Integer
        Dim UsePoint As Boolean
        Dim PositionList As List(Of clsPosition)
        Dim Points As List(Of clsMapPoint)
        Dim MapPoint As clsMapPoint
        Dim PointX As Point
        Dim SRSPoint As clsSRSData.clsSRSPoint

        Try
            Fastrouting_Action("Getting AUSOTS Track data from AUSOTSOppositeSRSList")
            For Each SRSData In FastroutingData.DataLists.AUSOTSOppositeSRSList
                If SRSData IsNot Nothing Then
                    ' Prev and Points start fresh for each non-null track, so no segment links two
                    ' tracks.
                    Prev = Nothing
                    Points = New List(Of clsMapPoint)
                    Fastrouting_Action(String.Format("Processing {0}", SRSData.Identifier))
                    If SRSData.SRSPoints IsNot Nothing Then
                        nPoints = SRSData.SRSPoints.Count
                        Fastrouting_Action(String.Format("AUSOTS track has {0} points", nPoints.ToString))

                        ' Computed for every track but used only for MNPS tracks whose identifier
                        ' starts with AUSOTS. The rounding is the same as for NAT: 9 points give
                        ' 4.5 → 4 → 3.
                        MnpsPoint = CInt(nPoints / 2)
                        If (MnpsPoint > 2) Then MnpsPoint -= 1

                        ' A new list for each track means the whole-track area test sees only this
                        ' track's positions.
                        PositionList = New List(Of clsPosition)

                        For Index As Integer = 0 To SRSData.SRSPoints.Count - 1

                            SRSPoint = SRSData.SRSPoints.Item(Index)
                            UsePoint = True
                            If SRSPoint.Position IsNot Nothing Then
                                ' The position is added before the distance check, so a rejected
                                ' far point still counts in the whole-track area test even though
                                ' its screen point is not used.
                                PositionList.Add(SRSPoint.Position)
                                'Onderzoek afstand posities
                                If Prev IsNot Nothing AndAlso SRSPoint.Position.GCDistanceTo(Prev.Position) > 1000 Then
                                    UsePoint = False
                                End If
                                If UsePoint Then
                                    Prev = FastroutingData.MapData.NewMapPoint(SRSPoint.Position)
                                End If

                                ' When the point was rejected, Prev is added again. Points then
                                ' holds a duplicate, the next pair draws nothing visible, and that
                                ' pair's Position is the earlier point's, which is what the
                                ' segment check tests.
                                Points.Add(Prev)
                            End If
                        Next
                        If FastroutingData.MapData.InsideMapArea(PositionList) Then
                            MapPoint = Nothing

                            ' Walks consecutive pairs. MapPoint holds the previous entry, so the
                            ' first entry only seeds it, and a track with one kept point draws no
                            ' line.
                            For Each P As clsMapPoint In Points
                                PointX = New Point(P.x, P.y)
                                'maak lijn voor de verschillende trajecten
                                If MapPoint IsNot Nothing Then
                                    'Alleen als op de kaart tekenen wanneer alle punten op de kaart liggen.
                                    If FastroutingData.MapData.InsideMapArea(New List(Of clsPosition) From {MapPoint.Position, P.Position}) Then
                                        ' A new pen is created and disposed for each segment that
                                        ' passes the two-end area check.
                                        Using TrackPen As New Pen(Colors.OppositeNATColor, 4)
                                            g.DrawLine(TrackPen, New Point(MapPoint.x, MapPoint.y), New Point(P.x, P.y))
                                        End Using
                                    End If

                                End If
                                MapPoint = P
                            Next

                            If (SRSData.IsMNPSTrack) AndAlso SRSData.Identifier.ToUpper.StartsWith("AUSOTS") Then
                                'MNPS route, attach a label
                                Dim LabelPosition As clsMapPoint = GetUniqueLabelMapPoint(SRSData.SRSPoints.Item(MnpsPoint).Position, SRSData.Identifier)
                                DrawLabel(New Point(LabelPosition.x, LabelPosition.y), SRSData.Identifier, CInt(LabelFont.Size), True, False, New Point(0, -15), Colors.OppositeTrackLabelColor)
                            End If
                        End If
                    End If
                End If
            Next

        Catch ex As Exception
            Throw New Exception("clsMap - DrawOppositeAUSOTS", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Runs the same steps as DrawOppositeAUSOTS over PACOTSOppositeSRSList. The differences are
    ''' that Prev and Points are reset before the null check and the label prefix is PACOTS.
    ''' </summary>
    Private Sub DrawOppositePACOTS()
        Dim SRSData As clsSRSData

        Dim Prev As clsMapPoint
        Dim nPoints As Integer = 0
        Dim MnpsPoint As Integer
        Dim UsePoint As Boolean
        Dim PositionList As List(Of clsPosition)
        Dim Points As List(Of clsMapPoint)
        Dim MapPoint As clsMapPoint
        Dim PointX As Point
        Dim SRSPoint As clsSRSData.clsSRSPoint

        Try
            Fastrouting_Action("Getting PACOTS Track data from PACOTSOppositeSRSList")
            For Each SRSData In FastroutingData.DataLists.PACOTSOppositeSRSList
                Prev = Nothing
                Points = New List(Of clsMapPoint)
                If SRSData IsNot Nothing Then

                    Fastrouting_Action(String.Format("Processing {0}", SRSData.Identifier))
                    If SRSData.SRSPoints IsNot Nothing Then
                        nPoints = SRSData.SRSPoints.Count
                        Fastrouting_Action(String.Format("PACOTS track has {0} points", nPoints.ToString))

                        ' Same mid-track index as AUSOTS: 8 points give 4 → 3, while 4 points give
                        ' 2 and keep it.
                        MnpsPoint = CInt(nPoints / 2)
                        If (MnpsPoint > 2) Then MnpsPoint -= 1

                        PositionList = New List(Of clsPosition)

                        For Index As Integer = 0 To SRSData.SRSPoints.Count - 1

                            SRSPoint = SRSData.SRSPoints.Item(Index)
                            UsePoint = True
                            If SRSPoint.Position IsNot Nothing Then
                                PositionList.Add(SRSPoint.Position)
                                'Onderzoek afstand posities
                                If Prev IsNot Nothing AndAlso SRSPoint.Position.GCDistanceTo(Prev.Position) > 1000 Then
                                    UsePoint = False
                                End If
                                If UsePoint Then
                                    Prev = FastroutingData.MapData.NewMapPoint(SRSPoint.Position)
                                End If

                                ' As with AUSOTS, a point rejected by the distance check re-adds
                                ' Prev, so it adds no visible length to the track.
                                Points.Add(Prev)
                            End If
                        Next
                        If FastroutingData.MapData.InsideMapArea(PositionList) Then
                            MapPoint = Nothing

                            For Each P As clsMapPoint In Points
                                PointX = New Point(P.x, P.y)
                                'maak lijn voor de verschillende trajecten
                                If MapPoint IsNot Nothing Then
                                    'Alleen als op de kaart tekenen wanneer alle punten op de kaart liggen.
                                    If FastroutingData.MapData.InsideMapArea(New List(Of clsPosition) From {MapPoint.Position, P.Position}) Then
                                        Using TrackPen As New Pen(Colors.OppositeNATColor, 4)
                                            g.DrawLine(TrackPen, New Point(MapPoint.x, MapPoint.y), New Point(P.x, P.y))
                                        End Using
                                    End If

                                End If
                                MapPoint = P
                            Next

                            ' The identifier is upper-cased before the prefix test, so a
                            ' lower-case pacots prefix still gets a label.
                            If (SRSData.IsMNPSTrack) AndAlso SRSData.Identifier.ToUpper.StartsWith("PACOTS") Then
                                'MNPS route, attach a label
                                Dim LabelPosition As clsMapPoint = GetUniqueLabelMapPoint(SRSData.SRSPoints.Item(MnpsPoint).Position, SRSData.Identifier)
                                DrawLabel(New Point(LabelPosition.x, LabelPosition.y), SRSData.Identifier, CInt(LabelFont.Size), True, False, New Point(0, -15), Colors.OppositeTrackLabelColor)
                            End If
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            Throw New Exception("clsMap - DrawOppositePACOTS", ex)
        End Try
    End Sub


    ''' <summary>
    ''' Finds a screen spot for a track label that no other label text holds, and reserves it in
    ''' SRSLabelPoints. It calls itself with a shifted position until it reaches a spot that is free
    ''' or held by the same text.
    ''' </summary>
    Private Function GetUniqueLabelMapPoint(Position As clsPosition, LabelText As String) As clsMapPoint
        'Calculate new label point
        Dim NewMapPoint As clsMapPoint = FastroutingData.MapData.NewMapPoint(Position)
        Dim NewPoint As New Point(NewMapPoint.x, NewMapPoint.y)
        'Check if point already occupied
        Dim newLabel As New clsLabel(NewPoint, LabelText, 0, False, New Point, Color.Black)
        ' The key is built from the label's Location as "X-Y", so (120, 45) gives "120-45". Two
        ' positions that map to the same pixel share a key.
        Dim keyId As String = newLabel.Location.X.ToString & "-" & newLabel.Location.Y.ToString
        If SRSLabelPoints.ContainsKey(keyId) Then
            ' The same text at the same spot returns the point without adding a second entry, so
            ' repeated labels of one track share a reservation.
            If SRSLabelPoints.Item(keyId).Text = LabelText Then
                'Same label already attached to this place
                Return NewMapPoint
            Else
                'Same place occupied, but almost certainly the track is repeating here. Slightly displace the position.
                Dim displace As Double = (FastroutingData.MapData.TopRightPosition.Latitude - FastroutingData.MapData.BottomLeftPosition.Latitude) / (FastroutingData.MapData.TopRightPoint.y / 10)
                ' The same shift is added to both latitude and longitude, moving the label
                ' diagonally. Each retry shifts again from the already shifted position.
                Dim newPosition As New clsPosition(Position.Latitude + displace, Position.Longitude + displace)
                Return GetUniqueLabelMapPoint(newPosition, LabelText)
            End If
        Else
            'Free: reserve and return new location
            SRSLabelPoints.Add(keyId, newLabel)
            Return NewMapPoint
        End If
    End Function

    ''' <summary>
    ''' Marks a route point with a circle around its screen point, and stores that point on the
    ''' item's MapPoint property.
    ''' </summary>
    Private Function DrawRoutePoint(MapItem As clsMapItem) As Boolean
        Try
            Dim MapPoint As clsMapPoint = FastroutingData.MapData.NewMapPoint(MapItem.Position)
            MapItem.MapPoint = MapPoint
            'snelle manier omdat er slechts een punt (en geen label) nodig is.
            Using RoutePen As New Pen(MapItem.RouteColor)
                ' The rectangle starts 10 left and 10 above the point and is 20 wide, which
                ' centres the circle: point (100, 50) gives the rectangle (90, 40, 20, 20).
                g.DrawEllipse(RoutePen, New Rectangle(MapPoint.x - 10, MapPoint.y - 10, 20, 20))
            End Using
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

    ''' <summary>
    ''' Shortcut that draws the route as the active route, with per-item and fixed leg colours.
    ''' </summary>
    Public Sub DrawRouteItems(RouteObjects As clsRouteObjects)
        Try
            Me.DrawRouteItems(RouteObjects, True)
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Draws a route leg by leg. PrevPosition holds where the last leg ended, starting at the
    ''' departure airport, and each item adds lines from there through Draw. With ActiveRoute False,
    ''' every line built here uses RouteObjects.RouteColor instead of the item and fixed colours.
    ''' </summary>
    Public Sub DrawRouteItems(RouteObjects As clsRouteObjects, ActiveRoute As Boolean)
        Try
            ' An empty route does nothing at all: no Refresh and no distance update.
            If RouteObjects.Count > 0 Then

                Dim PrevRouteItem As clsMapItem
                Dim RouteLine As clsRouteLine
                Dim MapItem As clsMapItem
                Dim PrevPosition As clsPosition

                For Each RouteItem As clsMapItem In RouteObjects.Items
                    ' Stay items do not move PrevPosition. The item right after a stay goes to the
                    ' branch below, which draws no line to it.
                    If RouteItem.Type = MapItemType.itmRouteStayItem Then
                        'Route Stay moet ook worden teruggegeven.
                        DrawStayItem(RouteItem)
                    Else
                        If PrevRouteItem IsNot Nothing AndAlso PrevRouteItem.Type = MapItemType.itmRouteStayItem Then
                            'Previous point was a Stay. Route direct to this item.
                            If RouteItem.Type = MapItemType.itmSIDData Then
                                Dim SidData As clsSidData = CType(RouteItem.Item, clsSidData)
                                Dim SidPoint As clsSidPoint = SidData.LastPoint
                                RouteItem = FindClosestNAV(SidPoint.ID, SidPoint.Position, False)
                            ElseIf RouteItem.Type = MapItemType.itmSTAR Then
                                Dim StarData As clsStarData = CType(RouteItem.Item, clsStarData)
                                Dim StarPoint As clsStarPoint = StarData.FirstPoint
                                RouteItem = FindClosestNAV(StarPoint.ID, StarPoint.Position, False)
                            End If

                            DrawStayItem(RouteItem)

                            ' PrevPosition jumps to the replacement item with no connecting line,
                            ' so the next leg starts there.
                            PrevPosition = RouteItem.Position
                        Else

                            ' On the first leg PrevPosition is empty and is seeded from the
                            ' departure airport. Without one, items draw nothing until the stay
                            ' branch gives PrevPosition a value.
                            If PrevPosition Is Nothing AndAlso StartData.ADEP Is Nothing = False Then PrevPosition = StartData.ADEP.Position

                            If PrevPosition IsNot Nothing Then
                                If RouteItem.Type = MapItemType.itmSIDData Then
                                    Dim SidData As clsSIDData = CType(RouteItem.Item, clsSIDData)
                                    Dim SIDPoint As clsSidPoint
                                    ' Availability is looked up by the SID ID and its last point
                                    ' ID, together with the flight date, airports and aircraft
                                    ' type from StartData.
                                    If IsSIDAvailable(m_CurrentUser, StartData.STDDate, StartData.ADEP, StartData.DEST, SidData.ID, SidData.LastPoint.ID, StartData.ACFTType) Then
                                        'Make a line from the previous to the first point of this SID
                                        For Each SIDPoint In SidData.DepPoints
                                            ' Only departure points within 500 of the current
                                            ' PrevPosition are joined. Because PrevPosition moves
                                            ' to each joined point, a skipped point does not stop
                                            ' later points from joining.
                                            If PrevPosition.GCDistanceTo(SIDPoint.Position) < 500 Then
                                                RouteLine = New clsRouteLine(PrevPosition, SIDPoint.Position, SIDPoint.ID)
                                                MapItem = New clsMapItem(RouteLine)
                                                If ActiveRoute Then
                                                    MapItem.RouteColor = RouteItem.RouteColor
                                                Else
                                                    MapItem.RouteColor = RouteObjects.RouteColor
                                                End If

                                                Draw(RouteObjects, MapItem)
                                                PrevPosition = MapItem.Position
                                            End If
                                        Next
                                    Else
                                        ' An unavailable SID gets one line straight to its last
                                        ' point, in the DCT colour for active routes, and only
                                        ' when that point is within 500.
                                        SIDPoint = SidData.LastPoint
                                        If PrevPosition.GCDistanceTo(SIDPoint.Position) < 500 Then
                                            RouteLine = New clsRouteLine(PrevPosition, SIDPoint.Position, SIDPoint.ID)
                                            MapItem = New clsMapItem(RouteLine)
                                            If ActiveRoute Then
                                                MapItem.RouteColor = Colors.RouteLineDCTColor
                                            Else
                                                MapItem.RouteColor = RouteObjects.RouteColor
                                            End If

                                            Draw(RouteObjects, MapItem)
                                            PrevPosition = MapItem.Position
                                        End If
                                    End If

                                ElseIf RouteItem.Type = MapItemType.itmSTAR Then
                                    Dim StarData As clsStarData = CType(RouteItem.Item, clsStarData)

                                    Dim STARPoint As clsStarPoint
                                    ' STAR availability uses the same IsSIDAvailable lookup, keyed
                                    ' on the STAR ID and its first point ID.
                                    If IsSIDAvailable(m_CurrentUser, StartData.STDDate, StartData.ADEP, StartData.DEST, StarData.ID, StarData.FirstPoint.ID, StartData.ACFTType) Then
                                        Dim n As Integer = 0
                                        ' The last item is detected by Id, so any item that shares
                                        ' that Id also counts. Only then does the line run through
                                        ' every arrival point: the first leg takes the item's
                                        ' colour, and later legs take the airway colour on active
                                        ' routes.
                                        If RouteObjects.Items(RouteObjects.Items.Count - 1).Id = RouteItem.Id Then
                                            For Each STARPoint In StarData.ArrPoints
                                                RouteLine = New clsRouteLine(PrevPosition, STARPoint.Position, STARPoint.ID)
                                                MapItem = New clsMapItem(RouteLine)
                                                If n = 0 Then
                                                    If ActiveRoute Then
                                                        MapItem.RouteColor = RouteItem.RouteColor
                                                    Else
                                                        MapItem.RouteColor = RouteObjects.RouteColor
                                                    End If
                                                Else
                                                    If ActiveRoute Then
                                                        MapItem.RouteColor = Colors.RouteLineAWYColor
                                                    Else
                                                        MapItem.RouteColor = RouteObjects.RouteColor
                                                    End If
                                                End If

                                                Draw(RouteObjects, MapItem)
                                                PrevPosition = MapItem.Position
                                                n += 1
                                            Next
                                        Else
                                            ' A STAR that is not the last item is entered with one
                                            ' line to its first point.
                                            STARPoint = StarData.FirstPoint
                                            RouteLine = New clsRouteLine(PrevPosition, STARPoint.Position, STARPoint.ID)
                                            MapItem = New clsMapItem(RouteLine)
                                            If ActiveRoute Then
                                                MapItem.RouteColor = RouteItem.RouteColor
                                            Else
                                                MapItem.RouteColor = RouteObjects.RouteColor
                                            End If

                                            Draw(RouteObjects, MapItem)
                                            PrevPosition = MapItem.Position
                                        End If
                                    Else
                                        ' An unavailable STAR is drawn the same way, as one line
                                        ' to its first point.
                                        STARPoint = StarData.FirstPoint
                                        RouteLine = New clsRouteLine(PrevPosition, STARPoint.Position, STARPoint.ID)
                                        MapItem = New clsMapItem(RouteLine)
                                        If ActiveRoute Then
                                            MapItem.RouteColor = RouteItem.RouteColor
                                        Else
                                            MapItem.RouteColor = RouteObjects.RouteColor
                                        End If

                                        Draw(RouteObjects, MapItem)
                                        PrevPosition = MapItem.Position
                                    End If

                                    If StartData.DEST Is Nothing = False Then
                                        ' When the STAR is the last item, a line from the last leg
                                        ' end to DEST closes the route. PrevPosition is not
                                        ' advanced by this line.
                                        If RouteObjects.Items.Last.Id = RouteItem.Id Then
                                            RouteLine = New clsRouteLine(PrevPosition, StartData.DEST.Position, StartData.DEST.Id)
                                            MapItem = New clsMapItem(RouteLine)
                                            If ActiveRoute Then
                                                MapItem.RouteColor = RouteItem.RouteColor
                                            Else
                                                MapItem.RouteColor = RouteObjects.RouteColor
                                            End If

                                            Draw(RouteObjects, MapItem)
                                        End If
                                    End If
                                Else
                                    ' Any other item is joined by a straight line from the last
                                    ' leg end to its own position.
                                    RouteLine = New clsRouteLine(PrevPosition, RouteItem.Position, RouteItem.Id)
                                    MapItem = New clsMapItem(RouteLine)
                                    If ActiveRoute Then
                                        MapItem.RouteColor = RouteItem.RouteColor
                                    Else
                                        MapItem.RouteColor = RouteObjects.RouteColor
                                    End If

                                    Draw(RouteObjects, MapItem)
                                    PrevPosition = MapItem.Position
                                End If
                            End If

                        End If
                    End If
                    ' PrevRouteItem keeps the item after any replacement by FindClosestNAV, so the
                    ' stay test above sees the replacement.
                    PrevRouteItem = RouteItem
                Next

                ' In Direct start-up mode, a final leg runs from the last leg end to
                ' FastroutingData.StartData.DEST, in the DCT colour for active routes.
                If FastroutingData.StartData.StartUpMode = FastroutingMode.Direct Then
                    RouteLine = New clsRouteLine(PrevPosition, FastroutingData.StartData.DEST.Position, FastroutingData.StartData.DEST.Id)
                    MapItem = New clsMapItem(RouteLine)

                    If ActiveRoute Then
                        MapItem.RouteColor = Colors.RouteLineDCTColor
                    Else
                        MapItem.RouteColor = RouteObjects.RouteColor
                    End If

                    Me.Draw(RouteObjects, MapItem)
                End If
                ' Refresh runs once, after all legs have been drawn.
                Me.Refresh()

                ' Only the active route updates RouteDistance, so drawing a comparison route
                ' leaves it unchanged.
                If ActiveRoute Then RouteDistance = CalcRouteDistance(RouteObjects)

            End If
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Loads SIDSTARCSVList when it is first needed and then answers from that list.
    ''' m_NoSIDSTARAvlbDataFound records a load that found nothing, so an empty source is not read
    ''' again on every call.
    ''' </summary>
    Public Shared Function IsSIDAvailable(user As IUser, stdDateTime As Date, adep As clsAPT, dest As clsAPT, sidId As String, pointId As String, acftType As String) As Boolean
        Try
            If FastroutingData.DataLists.SIDSTARCSVList.Count = 0 AndAlso Not m_NoSIDSTARAvlbDataFound Then
                'Lees data eventueel
                FileData.LoadSIDSTARAvlb(user, adep, dest)
                m_NoSIDSTARAvlbDataFound = (FastroutingData.DataLists.SIDSTARCSVList.Count = 0)
            End If
            Return IsSIDAvailable(FastroutingData.DataLists.SIDSTARCSVList, stdDateTime, adep, dest, sidId, pointId, acftType)
        Catch ex As Exception
            Throw New Exception("SIDData - IsSIDAvailable", ex)
        End Try
    End Function

    ''' <summary>
    ''' Checks against a list the caller supplies, and passes every argument unchanged to
    ''' NavigationDataHelper.IsSIDAvailable.
    ''' </summary>
    Public Shared Function IsSIDAvailable(sidStarClosureList As List(Of clsSIDSTARClosure), stdDateTime As Date, adep As clsAPT, dest As clsAPT, sidId As String, pointId As String, acftType As String) As Boolean
        Try
            Return NavigationDataHelper.IsSIDAvailable(sidStarClosureList, stdDateTime, adep, dest, sidId, pointId, acftType)
        Catch ex As Exception
            Throw New Exception("SIDData - IsSIDAvailable", ex)
        End Try
    End Function

End Class
