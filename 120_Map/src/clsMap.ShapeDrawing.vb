' Partial clsMap code that builds and paints the map. UpdateMap runs the grid, wind, startup and
' data steps in order, and DrawFromSQL picks the navaid, airway, procedure, airport and area
' layers from the startup mode, the price calculation flag and the load-all switches. Single items
' and shapes are routed by MapItemType through Draw, DrawMapShape and DrawNAVMapShape to
' type-specific painters, while ShowItem and the great-circle buffer test in Draw filter what
' appears. Low-level helpers turn positions into screen points via NewMapPoint, build GDI+ paths
' and regions, and draw dots, circles, hatch fills and labels on the shared Graphics object g.
' Most methods wrap failures in a new exception that names the map class, and UpdateMap and
' ShowItem add the step or branch they had reached.
Imports PPSData.FastroutingData.MapData
Imports System.Windows.Forms.Form
Imports SelnoTix.Legacy.MapItems
Imports SelnoTix.Legacy.NavItems
Imports SelnoTix.Legacy.Navigation
Imports ASGeometry
Imports System.Drawing.Drawing2D
Imports PPSData
Imports PPSData.FastroutingData
Imports ASNAV
Imports ASInterfaces
Imports System.Math
Imports System.Windows.Forms

Partial Public Class clsMap
    Implements IDisposable

#Region "Fields"

#End Region

#Region "Methods"
    ''' <summary>
    ''' Tests whether a position lies in any EROPS region by converting it to map coordinates and
    ''' hit-testing each GDI+ Region. Returns True at the first hit, and False when the list is
    ''' empty or no region contains the point.
    ''' </summary>
    Public Function InsideErops(Pos As clsPosition) As Boolean

        Try
            Dim MapPoint As clsMapPoint = FastroutingData.MapData.NewMapPoint(Pos)
            Dim IsInsideErops As Boolean = False

            For Each Region As Region In FastroutingData.DataLists.EropsRegions
                ' Region.IsVisible without a Graphics tests the point in the region's own
                ' coordinates, so the regions have to be in the same map-point space that
                ' NewMapPoint produces.
                If Region.IsVisible(CSng(MapPoint.x), CSng(MapPoint.y)) Then
                    IsInsideErops = True
                    Exit For
                End If
            Next

            Return IsInsideErops

        Catch ex As Exception
            Throw New System.Exception("Map - clsMap", ex)
        End Try

    End Function

    ''' <summary>
    ''' Rebuilds the map content in a fixed order: grid, wind positions, startup items, then the
    ''' data layers from DrawFromSQL.
    ''' </summary>
    Public Sub UpdateMap(RouteObjects As PPSData.clsRouteObjects)

        ' Holds the name of the step being run, so the wrapping message says which step failed,
        ' for example "Map - clsMap - DrawFromSQL".
        Dim Section As String

        Try
            Section = "CreateGrid"
            CreateGrid()

            Section = "CreateWindPositions"
            CreateWindPositions()

            Section = "CreateStartup"
            CreateStartup()

            Section = "DrawFromSQL"
            DrawFromSQL(RouteObjects)

            ' Loading is cleared only after every step has succeeded; if any step throws, the flag
            ' keeps its previous value.
            Me.Loading = False

        Catch ex As Exception
            Throw New System.Exception("Map - clsMap - " & Section, ex)

        End Try

    End Sub

    ''' <summary>
    ''' Layers are painted in call order, so the area layers at the end are drawn over navaids,
    ''' airways and airports.
    ''' </summary>
    Private Sub DrawFromSQL(RouteObjects As PPSData.clsRouteObjects)

        Try
            ' Navaids and user waypoints are skipped only when the mode is
            ' ETOfromPPS_CIPOffset_And_CIP and price calculation is on at the same time; either
            ' condition alone still draws them.
            If FastroutingData.StartData.StartUpMode <> FastroutingMode.ETOfromPPS_CIPOffset_And_CIP OrElse Not FastroutingData.StartData.PriceCalcMode Then
                DrawNAVFromSQL(RouteObjects)
                DrawUDWPFromFile()
            End If

            ' In Normal mode airways are drawn either all or only around departure and
            ' destination; in PlanningModeUseAirwayId a single airway is drawn; any other mode
            ' draws no airways.
            If FastroutingData.StartData.StartUpMode = FastroutingMode.Normal Then

                If LoadAllAirWays = True Then
                    DrawAWYFromSQL()
                Else
                    DrawDepDestAWYFromSQL()
                End If

            ElseIf FastroutingData.StartData.StartUpMode = FastroutingMode.PlanningModeUseAirwayId Then

                ' A negative AirwayMainId selects lookup by AirwayId wrapped in slashes, for
                ' example an AirwayId of 12 is passed as "/12/".
                If FastroutingData.StartData.AirwayMainId >= 0 Then
                    DrawAWYByMainIdFromSQL(FastroutingData.StartData.AirwayMainId)
                Else
                    DrawAWYFromSQL("/" & FastroutingData.StartData.AirwayId & "/")
                End If

            End If

            ' The same combined-mode test as above, applied to SIDs, STARs and their points.
            If FastroutingData.StartData.StartUpMode <> FastroutingMode.ETOfromPPS_CIPOffset_And_CIP OrElse Not FastroutingData.StartData.PriceCalcMode Then
                DrawSIDFromSQL()
                DrawDepPointsFromSQL()
                DrawSTARFromSQL()
                DrawArrPointsFromSQL()
            End If

            ' LoadAllApts overrides every mode. Otherwise the combined price calculation mode
            ' draws its airport list and route, and every other case draws departure, destination
            ' and alternates.
            If LoadAllApts Then
                DrawAPTFromSQL()
            Else
                If FastroutingData.StartData.StartUpMode = FastroutingMode.ETOfromPPS_CIPOffset_And_CIP AndAlso FastroutingData.StartData.PriceCalcMode Then
                    DrawPriceCalcApts()
                    DrawPriceCalcRoute()
                Else
                    DrawDepDestAlt()
                End If
            End If

            If ViewHandler.DrawPAXInfo Then
                DrawPAXInfoFromSQL()
            End If

            ' The area layers are drawn in every mode.
            DrawFIRFromSQL()
            DrawRestrAreasFromSQL()
            DrawVulcAshAreasFromSQL()
            DrawNFZFromFile()

        Catch ex As Exception
            Throw New System.Exception("Map - clsMap", ex)

        End Try

    End Sub

    ''' <summary>
    ''' Airports are shown when they are ADEP, DEST or a set alternate, or when all airports are
    ''' loaded. Any other item is shown only if its wrapped Item is a clsNAVItem; otherwise the
    ''' function falls through to the default False.
    ''' </summary>
    Public Function ShowItem(Item As clsMapItem) As Boolean

        ' Records the branch reached, so the wrapping exception names it.
        Dim Section As String

        Try
            If Item.Type = MapItemType.APT Then

                Section = "Item.Type = APT"
                If Item.Id = FastroutingData.StartData.ADEP.Id OrElse Item.Id = FastroutingData.StartData.DEST.Id Then
                    Section = "Item.Id = FastroutingData.Startdata.ADEP.ID Or Item.Id = FastroutingData.Startdata.DEST.ID"
                    Return True
                ElseIf Not FastroutingData.StartData.ALT1 Is Nothing AndAlso Item.Id = FastroutingData.StartData.ALT1.Id Then
                    Section = "Not FastroutingData.Startdata.ALT1 Is Nothing AndAlso Item.Id = FastroutingData.Startdata.ALT1.ID"
                    Return True
                ElseIf Not FastroutingData.StartData.ALT2 Is Nothing AndAlso Item.Id = FastroutingData.StartData.ALT2.Id Then
                    Section = "Not FastroutingData.Startdata.ALT2 Is Nothing AndAlso Item.Id = FastroutingData.Startdata.ALT2.ID"
                    Return True
                ElseIf Me.LoadAllApts Then
                    Section = "Me.LoadAllApts"
                    Return True
                Else
                    Section = "ELSE"
                    Return False
                End If
            Else
                If TypeOf Item.Item Is clsNAVItem Then
                    Return True
                End If
            End If


        Catch ex As Exception
            Throw New System.Exception("Map - clsMAP - " & Section, ex)

        End Try

    End Function

    ''' <summary>
    ''' Dispatches a shape to its painter by Type and returns that painter's result. Types with no
    ''' branch, and LABELSHAPE subtypes other than ADEP, DEST, ALT1, ALT2 and APT, return the
    ''' default False.
    ''' </summary>
    Private Function DrawMapShape(MapShape As clsMapShape) As Boolean

        Try

            If MapShape.Type = MapItemType.ETOPS Then
                DrawMapShape = DrawETOPSMapShape(MapShape)

            ElseIf MapShape.Type = MapItemType.APT Then
                DrawMapShape = DrawAptMapShape(MapShape)

            ElseIf MapShape.Type = MapItemType.VOR OrElse
            MapShape.Type = MapItemType.NDB OrElse
            MapShape.Type = MapItemType.TACAN OrElse
            MapShape.Type = MapItemType.UDWP OrElse
            MapShape.Type = MapItemType.AWYFIX OrElse
            MapShape.Type = MapItemType.RVSM OrElse
            MapShape.Type = MapItemType.MNPS OrElse
            MapShape.Type = MapItemType.UDWP Then

                '20180807
                DrawMapShape = DrawNAVMapShape(MapShape)

            ElseIf MapShape.Type = MapItemType.STAR OrElse
            MapShape.Type = MapItemType.SID Then
                DrawMapShape = DrawSIDSTARMapShape(MapShape)

            ElseIf MapShape.Type = MapItemType.NATIONBORDERSHAPE Then
                DrawMapShape = DrawBorderMapShape(MapShape)

            ElseIf MapShape.Type = MapItemType.LABELSHAPE Then
                ' SubType is upper-cased before the comparison, so "adep" and "ADEP" both select
                ' the departure label.
                If MapShape.SubType.ToUpper = "ADEP" Then
                    DrawMapShape = DrawADEPLabelMapShape(MapShape)
                ElseIf MapShape.SubType.ToUpper = "DEST" Then
                    DrawMapShape = DrawDESTLabelMapShape(MapShape)
                ElseIf MapShape.SubType.ToUpper = "ALT1" OrElse MapShape.SubType.ToUpper = "ALT2" Then
                    DrawMapShape = DrawALTLabelMapShape(MapShape)
                ElseIf MapShape.SubType.ToUpper = "APT" Then
                    DrawMapShape = DrawAPTLabelMapShape(MapShape)
                End If
            End If


        Catch ex As Exception
            Throw New System.Exception("Map - clsMap", ex)

        End Try

    End Function

    ''' <summary>
    ''' Builds a GraphicsPath from the shape's positions and copies it into a Region; the caller
    ''' owns the returned Region and disposes it.
    ''' </summary>
    Private Function GetRegion(MapShape As clsMapShape) As Region
        Dim P As GraphicsPath

        Try
            P = GetPath(MapShape)
            GetRegion = New Region(P)
            ' The Region holds its own copy of the outline, so the path can be disposed at once.
            P.Dispose()

        Catch ex As Exception
            Throw New System.Exception("Map - clsMap", ex)

        End Try

    End Function

    ''' <summary>
    ''' Converts each position to screen coordinates with NewMapPoint and builds the path from one
    ''' point per position, in list order.
    ''' </summary>
    Private Function GetPath(MapShape As clsMapShape) As GraphicsPath
        Dim MapPoint As clsMapPoint
        Dim PList() As Point
        Dim TList() As Byte

        Try
            ReDim PList(MapShape.Positions.Count - 1)
            ReDim TList(MapShape.Positions.Count - 1)

            For i As Integer = 0 To MapShape.Positions.Count - 1
                MapPoint = NewMapPoint(MapShape.Positions(i))
                PList(i) = New Point(MapPoint.x, MapPoint.y)
                ' Type byte 1 is PathPointType.Line, so consecutive positions are joined by
                ' straight segments rather than curves.
                TList(i) = 1
            Next

            GetPath = New GraphicsPath(PList, TList)

        Catch ex As Exception
            Throw New System.Exception("Map - clsMap", ex)

        End Try

    End Function

    ''' <summary>
    ''' Delegates to MapData.GetPointList and wraps any failure with the class name.
    ''' </summary>
    Private Function GetPointList(MapShape As clsMapShape) As Point()

        Try
            Return FastroutingData.MapData.GetPointList(MapShape)
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)

        End Try

    End Function

    ''' <summary>
    ''' Same as above, passing Datum through unchanged to MapData.
    ''' </summary>
    Private Function GetPointList(MapShape As clsMapShape, Datum As Integer) As Point()

        Try

            Return FastroutingData.MapData.GetPointList(MapShape, Datum)

        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)

        End Try
    End Function

    ''' <summary>
    ''' Delegates the date-line test to MapData and wraps any failure.
    ''' </summary>
    Private Function MapShapeCrossingDateLine(MapShape As clsMapShape) As Boolean

        Try
            Return FastroutingData.MapData.MapShapeCrossingDateLine(MapShape)
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)

        End Try
    End Function

    ''' <summary>
    ''' Fills the region on g with a hatch pattern: ForeColor draws the hatch lines and BackColor
    ''' the space between them. A new brush is created and disposed on each call.
    ''' </summary>
    Private Function FillRegionHatchBrush(R As Region, Style As HatchStyle, ForeColor As Color, BackColor As Color) As Boolean
        Dim B As Brush

        Try
            B = New HatchBrush(Style, ForeColor, BackColor)
            g.FillRegion(B, R)
            B.Dispose()

        Catch ex As Exception
            Throw New System.Exception("Map - clsMap", ex)

        End Try

    End Function

    ''' <summary>
    ''' Outlines the path on g with a one-pixel pen of LineColor, created and disposed on each call.
    ''' </summary>
    Private Function DrawPath(GP As GraphicsPath, LineColor As Color) As Boolean
        Dim P As Pen

        Try
            P = New Pen(LineColor)
            g.DrawPath(P, GP)
            P.Dispose()

        Catch ex As Exception
            Throw New System.Exception("Map - clsMap", ex)

        End Try

    End Function

    ''' <summary>
    ''' Finds a point inside a shape that has at least three positions. It probes nine points of the
    ''' region's bounding box and returns the first one that lies inside the region.
    ''' </summary>
    Public Function GetMapShapeCenter(RestrAreaShape As clsMapShape) As Point

        Dim R As Region
        Dim CenterPoint As Point
        Dim RectF As RectangleF

        Try
            If RestrAreaShape.Positions.Count >= 3 Then
                R = GetRegion(RestrAreaShape)
                ' Bounds are measured with g's transform, in the same screen space as the points
                ' from GetPath.
                RectF = R.GetBounds(g)
                CenterPoint = New Point(RectF.Left + (RectF.Width / 2), RectF.Top + (RectF.Height / 2))

                ' The offsets are cumulative and walk a 3x3 grid at quarter points: the centre
                ' row, then a quarter height up, then a quarter height down. For bounds at 0,0
                ' with size 100x40, the probes are (50,20), (25,20), (75,20), (50,10), (25,10),
                ' (75,10), (50,30), (25,30) and (75,30).
                For i As Integer = 0 To 8
                    Select Case i
                        Case 0
                        Case 1 : CenterPoint.Offset(-RectF.Width / 4, 0)
                        Case 2 : CenterPoint.Offset(RectF.Width / 2, 0)
                        Case 3 : CenterPoint.Offset(-RectF.Width / 4, -RectF.Height / 4)
                        Case 4 : CenterPoint.Offset(-RectF.Width / 4, 0)
                        Case 5 : CenterPoint.Offset(RectF.Width / 2, 0)
                        Case 6 : CenterPoint.Offset(-RectF.Width / 4, RectF.Height / 2)
                        Case 7 : CenterPoint.Offset(-RectF.Width / 4, 0)
                        Case 8 : CenterPoint.Offset(RectF.Width / 2, 0)
                    End Select

                    ' A probe equal to Point.Empty, (0,0), is never accepted. When the ninth probe
                    ' also fails, Point.Empty is returned, the same value a shape with fewer than
                    ' three positions gets.
                    If Not CenterPoint = Nothing AndAlso R.IsVisible(CenterPoint) Then
                        Return CenterPoint
                    ElseIf i = 8 Then
                        Return Nothing
                    End If
                Next i
            End If

        Catch
            Throw New System.Exception()

        Finally
            ' The region is disposed on every exit, including the early return from inside the
            ' loop.
            If R IsNot Nothing Then R.Dispose()

        End Try

    End Function

    ''' <summary>
    ''' Draws a small ring of fixed size for an item. The item's MapPoint is stored before the area
    ''' test, so it is set even when the dot is outside the map area and nothing is drawn. Returns
    ''' True only if the dot was drawn.
    ''' </summary>
    Private Function DrawDot(MapItem As clsMapItem) As Boolean
        Dim Circle As clsCircle
        Dim MapPoint As clsMapPoint
        Dim ReturnVal As Boolean = False

        Try
            MapPoint = NewMapPoint(MapItem.Position)
            MapItem.MapPoint = MapPoint
            Circle = New clsCircle(MapPoint, 2)
            If InsideMapArea(MapPoint.Position) Then
                Using P As New Pen(MapItem.Color)
                    g.DrawEllipse(P, Circle.TopLeft.X, Circle.TopLeft.Y, Circle.SizeInPixels, Circle.SizeInPixels)
                End Using
                ReturnVal = True
            End If
            Return ReturnVal

        Catch ex As Exception
            Throw New System.Exception("Map - clsMap", ex)

        End Try

    End Function

    ''' <summary>
    ''' Draws a ring of the common ItemSize for a single-position shape, using a pen of the given
    ''' Width. Shapes with zero or several positions, or outside the map area, return False without
    ''' drawing.
    ''' </summary>
    Private Function DrawCircle(MapShape As clsMapShape, Width As Single) As Boolean
        Dim Circle As clsCircle
        Dim MapPoint As clsMapPoint
        Dim ReturnVal As Boolean = False

        Try
            If MapShape.Positions.Count = 1 Then
                MapPoint = NewMapPoint(MapShape.Positions(0))
                Circle = New clsCircle(MapPoint, FastroutingData.Common.ItemSize)
                If InsideMapArea(MapPoint.Position) Then
                    Using P As New Pen(MapShape.LineColor, Width)
                        g.DrawEllipse(P, Circle.TopLeft.X, Circle.TopLeft.Y, Circle.SizeInPixels, Circle.SizeInPixels)
                    End Using
                    ReturnVal = True
                End If
            End If
            Return ReturnVal

        Catch ex As Exception
            Throw New System.Exception("Map - clsMap", ex)

        End Try

    End Function

    ''' <summary>
    ''' Searches the price calculation airport list by Id in order and stops at the first match; an
    ''' empty list gives False.
    ''' </summary>
    Private Function AptIdInPriceCalcAptList(AptId As String) As Boolean
        Dim AptIdFound As Boolean = False

        Try
            For Each Apt As clsAPT In FastroutingData.DataLists.PriceCalcAptList
                If Apt.Id = AptId Then
                    AptIdFound = True
                    Exit For
                End If
            Next
            Return AptIdFound
        Catch ex As Exception
            Throw New System.Exception("Map - clsMap", ex)
        End Try
    End Function

    ''' <summary>
    ''' Convenience overloads fill in the defaults: plain style, and black text unless a colour is
    ''' given.
    ''' </summary>
    Private Sub DrawLabel(RefPoint As Point, LabelText As String, FontSize As Integer, Offset As Point)
        Try
            DrawLabel(RefPoint, LabelText, FontSize, False, False, Offset, Color.Black)
        Catch ex As Exception
            Throw New System.Exception("Map - clsMap", ex)
        End Try
    End Sub

    Private Sub DrawLabel(RefPoint As Point, LabelText As String, FontSize As Integer, Bold As Boolean, Italic As Boolean, Offset As Point)
        Try
            DrawLabel(RefPoint, LabelText, FontSize, Bold, Italic, Offset, Color.Black)
        Catch ex As Exception
            Throw New System.Exception("Map - clsMap", ex)
        End Try
    End Sub

    Private Sub DrawLabel(RefPoint As Point, LabelText As String, FontSize As Integer, OffsetPoint As Point, Color As Color)
        Try
            DrawLabel(RefPoint, LabelText, FontSize, False, False, OffsetPoint, Color)
        Catch ex As Exception
            Throw New System.Exception("Map - clsMap", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Draws the text with its top-left corner at RefPoint moved by OffsetPoint; for example,
    ''' RefPoint (100,50) with offset (5,-12) draws at (105,38).
    ''' </summary>
    Private Sub DrawLabel(RefPoint As Point, LabelText As String, FontSize As Integer, Bold As Boolean, Italic As Boolean,
        OffsetPoint As Point, Color As Color)
        Dim Position As New Point()

        Try

            Position = RefPoint
            Position.Offset(OffsetPoint)

            ' LabelFont is replaced by a new font at FontSize with the requested style and keeps
            ' it after the call, so later reads of LabelFont see the last label's size and style.
            Dim OldFont As Font = LabelFont
            If Bold Then
                If Italic Then
                    LabelFont = New Font(LabelFont.FontFamily, FontSize, FontStyle.Italic Or FontStyle.Bold)
                Else
                    LabelFont = New Font(LabelFont.FontFamily, FontSize, FontStyle.Bold)
                End If
            Else
                If Italic Then
                    LabelFont = New Font(LabelFont.FontFamily, FontSize, FontStyle.Italic)
                Else
                    LabelFont = New Font(LabelFont.FontFamily, FontSize)
                End If
            End If
            ' The old font is disposed only after the new one is built, because the new font takes
            ' its FontFamily from the old one.
            OldFont.Dispose()

            Using B As New SolidBrush(Color)
                g.DrawString(LabelText, LabelFont, B, Position.X, Position.Y)
            End Using


        Catch ex As Exception
            Throw New System.Exception("Map - clsMap", ex)

        End Try

    End Sub

    ''' <summary>
    ''' Returns the slope angle of the line p1-p2 in degrees from Atan, in the open range -90 to 90.
    ''' Both directions of a line give the same angle: (10,10) to (0,0) and (0,0) to (10,10) both
    ''' give 45.
    ''' </summary>
    Private Function GetAngle(p1 As Point, p2 As Point) As Double
        Dim A As Double

        Try
            ' Points that share an X or a Y give 0, which also avoids a division by zero; a
            ' vertical line therefore reports 0 rather than 90.
            If p1.X <> p2.X AndAlso p1.Y <> p2.Y Then
                A = Math.Atan(CDbl(p1.Y - p2.Y) / CDbl(p1.X - p2.X)) * 180 / Math.PI
            Else
                A = 0
            End If

            Return A

        Catch ex As Exception
            Throw New System.Exception("Map - clsMap", ex)

        End Try

    End Function

    ''' <summary>
    ''' Draws one map item by type and returns the painter's result.
    ''' </summary>
    Private Function Draw(RouteObjects As PPSData.clsRouteObjects, MapItem As clsMapItem) As Boolean

        Try
            Select Case MapItem.Type
                Case MapItemType.RVSM, MapItemType.NDB, MapItemType.TACAN, MapItemType.VOR, MapItemType.AWYFIX, MapItemType.MNPS
                    ' Unless LoadAll is set, navaids, fixes, RVSM and MNPS points outside the
                    ' buffer around the departure-destination great circle return False before
                    ' drawing. UDWP is not in this filter, so user waypoints always go on to their
                    ' painter.
                    If FastroutingData.Common.LoadAll = False Then
                        If Not GCDistFromGCTrackLessThanBuffer(MapItem.Position, FastroutingData.StartData.ADEP.Position, FastroutingData.StartData.DEST.Position,
                                                               FastroutingData.StartData.OrigBLPos, FastroutingData.StartData.OrigTRPos,
                                                               FastroutingData.StartData.GCRouteDistanceBuffer, FastroutingData.StartData.GCRouteDistance) Then
                            Return False
                        End If
                    End If
            End Select

            Select Case MapItem.Type

                Case MapItemType.AWYFIX
                    Return DrawAwyFix(RouteObjects, MapItem)
                Case MapItemType.UDWP
                    Return DrawUDWP(MapItem)
                Case MapItemType.NDB
                    Return DrawNDB(RouteObjects, MapItem)
                Case MapItemType.VOR
                    Return DrawVOR(RouteObjects, MapItem)
                Case MapItemType.TACAN
                    Return DrawTACAN(RouteObjects, MapItem)
                Case MapItemType.RVSM
                    Return DrawRVSM(RouteObjects, MapItem)
                Case MapItemType.NATIONBORDER
                    Return DrawBorderShape(MapItem)
                Case MapItemType.FIR
                    Return DrawFIRShape(MapItem, False)
                Case MapItemType.AWY
                    Dim AirWay As clsAirWay
                    AirWay = CType(MapItem.Item, clsAirWay)
                    Return DrawAirWay(AirWay, Nothing)
                Case MapItemType.GCTRACK
                    Return DrawGreatCircleLine(MapItem)
                Case MapItemType.TRACK
                    Return DrawRouteLine(MapItem)
                Case MapItemType.APT
                    ' This case draws no airport; it shows a message box and returns the default
                    ' False, as do types without a case.
                    MsgBox("Den bruges endnu")
                Case MapItemType.ZOOMCROSS
                    Return DrawZoomCross(MapItem)
                Case MapItemType.BULLSEYE
                    Return DrawBullsEye(MapItem)
                Case MapItemType.STAR
                    Return DrawStar(MapItem)
                Case MapItemType.SID
                    Return DrawSid(MapItem)
                Case MapItemType.MNPS
                    Return DrawMNPS(RouteObjects, MapItem)
                Case MapItemType.SRS
                    Return DrawSRS(MapItem)
            End Select

        Catch ex As Exception
            Throw New System.Exception("Map - clsMap", ex)

        End Try

    End Function

    ''' <summary>
    ''' Picks the symbol by type: circles for VOR, TACAN, NDB and UDWP; triangles for airway fixes,
    ''' RVSM, and MNPS shapes whose SubType is not "MNPS"; a star for MNPS shapes with SubType
    ''' "MNPS". SubType is compared as given, not upper-cased.
    ''' </summary>
    Private Function DrawNAVMapShape(MapShape As clsMapShape) As Boolean

        Try

            If MapShape.Type = MapItemType.VOR OrElse
            MapShape.Type = MapItemType.TACAN OrElse
            MapShape.Type = MapItemType.NDB OrElse
            MapShape.Type = MapItemType.UDWP Then
                Return DrawNAVCircle(MapShape)
            ElseIf MapShape.Type = MapItemType.AWYFIX OrElse
            MapShape.Type = MapItemType.RVSM OrElse
            (MapShape.Type = MapItemType.MNPS AndAlso Not MapShape.SubType = "MNPS") Then
                Return DrawNAVTriangle(MapShape)
            ElseIf MapShape.Type = MapItemType.MNPS AndAlso MapShape.SubType = "MNPS" Then
                Return DrawNAVStar(MapShape)
            End If

        Catch ex As Exception
            Throw New System.Exception("Map - clsMap", ex)

        End Try

    End Function

    ''' <summary>
    ''' Registers the item in the departure-destination navaid list before the visibility check, so
    ''' items are collected there even when ShowItem hides them. The painters' return values are
    ''' ignored.
    ''' </summary>
    Private Sub DrawNAV(RouteObjects As PPSData.clsRouteObjects, item As clsMapItem)
        Try

            AddItemToDepDestNavList(item)
            If Not ShowItem(item) Then Return

            Select Case item.Type
                ' Airports are registered in the list but not drawn here.
                Case MapItemType.APT
                Case MapItemType.AWYFIX
                    DrawAwyFix(RouteObjects, item)
                ' MNPS items use the airway-fix painter here, not DrawMNPS.
                Case MapItemType.MNPS
                    DrawAwyFix(RouteObjects, item)
                Case MapItemType.NDB
                    DrawNDB(RouteObjects, item)
                Case MapItemType.TACAN
                    DrawTACAN(RouteObjects, item)
                Case MapItemType.RVSM
                    DrawRVSM(RouteObjects, item)
                Case MapItemType.VOR
                    DrawVOR(RouteObjects, item)
            End Select

        Catch ex As Exception
            Throw New System.Exception("Map - clsMap", ex)

        End Try
    End Sub

    ''' <summary>
    ''' Adds the item under its Id when it lies within DepDestAirwayDist of a reference position. In
    ''' single-circle mode one shared reference is used; otherwise being near either the ADEP or the
    ''' DEST reference is enough. For example, with a limit of 100, an item 80 from the ADEP
    ''' reference and 300 from the DEST reference is added.
    ''' </summary>
    Private Sub AddItemToDepDestNavList(item As clsMapItem)
        If FastroutingData.DataLists.DepDestNAVList.ContainsKey(item.Id) Then
            'Item is already added and do not need to be added again
            Exit Sub
        End If
        If FastroutingData.StartData.DepDestAirwaySingleCircle Then
            If item.Position.GCDistanceTo(FastroutingData.StartData.DepDestAirwayRefPosition) <= FastroutingData.StartData.DepDestAirwayDist Then
                FastroutingData.DataLists.DepDestNAVList.Add(item.Id, item)
            End If
        Else
            If item.Position.GCDistanceTo(FastroutingData.StartData.ADEPAirwayRefPosition) <= FastroutingData.StartData.DepDestAirwayDist OrElse
                    item.Position.GCDistanceTo(FastroutingData.StartData.DESTAirwayRefPosition) <= FastroutingData.StartData.DepDestAirwayDist Then
                FastroutingData.DataLists.DepDestNAVList.Add(item.Id, item)
            End If
        End If
    End Sub
#End Region


End Class
