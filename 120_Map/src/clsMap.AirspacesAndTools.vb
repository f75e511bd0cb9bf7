' Draws restricted airspaces, volcanic-ash areas, zoom crosses, stay markers and rubber-band lines
' onto the map's shared Graphics object g, and supplies great-circle and unit-conversion helpers,
' resize handling and disposal. Restricted airspaces come from NAVDataHelperInstance and are
' filtered by the start flight level and by the letter codes in ViewHandler.DrawRestrAreaTypes
' before each one is turned into a map shape, hatched and labelled. Volcanic-ash areas are read
' from the global data lists, grouped by concentration and drawn in a fixed order so that high
' concentration ends up on top. Every draw path reads the ViewHandler switches and the global
' PPSData.FastroutingData state, so both must be populated before drawing.
Imports System.Drawing.Drawing2D
Imports SelnoTix.NavigationDatabase.Entity
Imports SelnoTix.Legacy.MapItems
Imports SelnoTix.Legacy.Navigation
Imports PPSData.FastroutingData.Enums

Partial Public Class clsMap
    Implements IDisposable

#Region "Draw Functions"

    ''' <summary>
    ''' The position is converted to a screen point and stored on the item, and a plus sign is drawn
    ''' with arms reaching 10 pixels each way. For example, a point at (100,50) gives a horizontal
    ''' stroke from x=90 to x=110.
    ''' </summary>
    Private Function DrawZoomCross(ByVal MapItem As clsMapItem) As Boolean
        'Draws a ZoomCross
        Try
            Dim MapPoint As clsMapPoint

                MapPoint = PPSData.FastroutingData.MapData.NewMapPoint(MapItem.Position)

            MapItem.MapPoint = MapPoint

            Using P As New Pen(MapItem.Color)
                g.DrawLine(P, MapPoint.x, MapPoint.y - 10, MapPoint.x, MapPoint.y + 10)
                g.DrawLine(P, MapPoint.x - 10, MapPoint.y, MapPoint.x + 10, MapPoint.y)
            End Using

        Catch ex As Exception
            ' Any failure is rethrown wrapped in a fixed context message with the original as the
            ' inner exception, and the methods below follow the same pattern.
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

    ''' <summary>
    ''' Draws a circle of diameter 20 centred on the item's screen point. The bounding box starts 10
    ''' pixels, the radius, up and left of the centre.
    ''' </summary>
    Private Function DrawStayItem(ByVal MapItem As clsMapItem) As Boolean
        Dim MapPoint As clsMapPoint
        Try

                MapPoint = PPSData.FastroutingData.MapData.NewMapPoint(MapItem.Position)

            ' The computed screen point is kept on the item, so later code can reuse it without
            ' converting the position again.
            MapItem.MapPoint = MapPoint

            Using P As New Pen(MapItem.Color)
                g.DrawEllipse(P, MapPoint.x - 10, MapPoint.y - 10, 20, 20)
            End Using
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

    ''' <summary>
    ''' Does nothing unless restricted areas are switched on. Otherwise it fetches every restricted
    ''' airspace and draws only those that match the current flight level and an enabled type.
    ''' </summary>
    Private Sub DrawRestrAreasFromSQL()
        Dim r As List(Of ERestrictedAirspace)

        Try
            If (ViewHandler.DrawRestrAreas = False) Then
                Return
            End If

            r = Me.NAVDataHelperInstance.GetRestrictedAirspaces()

            For Each p As ERestrictedAirspace In r
                ' Both limits are inclusive. With limits 300 to 350, flight level 350 is drawn and
                ' 351 is not.
                If (PPSData.FastroutingData.StartData.FlightLevel >= p.LowerLimit AndAlso PPSData.FastroutingData.StartData.FlightLevel <= p.UpperLimit AndAlso ShouldDrawThisTypeOfRestrictedAirspace(p)) Then
                    DrawRestrictedAirspace(p)
                End If
            Next
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Maps the airspace type to a one-letter code and does an ordinal, case-sensitive substring
    ''' search for it in the enabled-types string. For example, Danger becomes "D", so with
    ''' DrawRestrAreaTypes "DPR" it is drawn, while Warning ("W") is not. A Nothing airspace is
    ''' rejected.
    ''' </summary>
    Private Function ShouldDrawThisTypeOfRestrictedAirspace(ByVal restrictedAirspace As ERestrictedAirspace) As Boolean

        If (restrictedAirspace Is Nothing) Then Return False

        Dim restrictedType As String = String.Empty

        Select Case restrictedAirspace.RestrictedAirspaceType
            Case RestrictedAirspaceType.Restricted
                restrictedType = "A"
                Exit Select
            Case RestrictedAirspaceType.Conditional
                restrictedType = "C"
                Exit Select
            Case RestrictedAirspaceType.Danger
                restrictedType = "D"
                Exit Select
            Case RestrictedAirspaceType.Military
                restrictedType = "M"
                Exit Select
            Case RestrictedAirspaceType.Noxious
                restrictedType = "N"
                Exit Select
            Case RestrictedAirspaceType.Prohibited
                restrictedType = "P"
                Exit Select
            Case RestrictedAirspaceType.Temporary
                ' Temporary uses the letter "R", not "T", because "T" is already taken by
                ' Training.
                restrictedType = "R"
                Exit Select
            Case RestrictedAirspaceType.Training
                restrictedType = "T"
                Exit Select
            Case RestrictedAirspaceType.UAV
                restrictedType = "U"
                Exit Select
            Case RestrictedAirspaceType.Warning
                restrictedType = "W"
                Exit Select
            Case Else
                restrictedType = String.Empty
                Exit Select
        End Select
        Return ViewHandler.DrawRestrAreaTypes.IndexOf(restrictedType, StringComparison.Ordinal) >= 0
    End Function
    ''' <summary>
    ''' Checks the switch again so a direct call is also gated. The airspace then goes through shape
    ''' validation, conversion to a map shape and a map-area test before it is hatched red at 50% on
    ''' a transparent background and labelled at its centre in black.
    ''' </summary>
    Private Function DrawRestrictedAirspace(ByVal restrictedAirspace As ERestrictedAirspace) As Boolean

        Try
            'Draws restricted area
            Dim MapShape As clsMapShape
            Dim Center As Point
            Dim region As Region

            If ViewHandler.DrawRestrAreas = False Then Return False

            If restrictedAirspace Is Nothing OrElse restrictedAirspace.Shape Is Nothing Then Return False


                If Not PPSData.FastroutingData.RestrAreaData.IsValidShape(restrictedAirspace) Then Return Nothing

                MapShape = PPSData.FastroutingData.RestrAreaData.GetMapShape(restrictedAirspace)

                If MapShape Is Nothing Then Return Nothing

                If PPSData.FastroutingData.MapData.InsideMapArea(MapShape) Then

                    Center = GetMapShapeCenter(MapShape)

                    ' A centre of exactly (0,0) is taken as no usable centre, so neither the fill
                    ' nor the label is drawn.
                    If Center.X = 0 AndAlso Center.Y = 0 Then Return Nothing

                    'Determine region
                    region = GetRegion(MapShape)

                    FillRegionHatchBrush(region, HatchStyle.Percent50, Color.Transparent, Color.Red)
                    ' The Region holds a GDI+ resource and is released as soon as the fill is
                    ' done, before the label is drawn.
                    region.Dispose()

                    DrawLabel(Center, MapShape.LabelText, LabelSize, True, True, New Point(0, 0), Color.Black)

                End If
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Sorts the ash areas by comparing the upper-cased concentration with the upper-cased enum
    ''' names, so matching ignores case. Areas whose concentration matches none of the three names
    ''' are never drawn. Medium is painted first, then low, then high, so high-concentration
    ''' hatching is laid over the others where they overlap.
    ''' </summary>
    Private Sub DrawVulcAshAreasFromSQL()
        Dim MapItem As clsMapItem
        Dim vulcAshArea As clsVulcAshArea

        Dim highVulcAshAreas As New List(Of clsVulcAshArea)
        Dim mediumVulcAshAreas As New List(Of clsVulcAshArea)
        Dim lowVulcAshAreas As New List(Of clsVulcAshArea)

        Try
            If ViewHandler.DrawVulcAshAreas = False Then Exit Sub

            For Each vulcAshArea In PPSData.FastroutingData.DataLists.VulcAreasList
                Select Case vulcAshArea.Concentration.ToUpper
                    Case VulcAshConcentrationType.High.ToString.ToUpper
                        highVulcAshAreas.Add(vulcAshArea)
                    Case VulcAshConcentrationType.Medium.ToString.ToUpper
                        mediumVulcAshAreas.Add(vulcAshArea)
                    Case VulcAshConcentrationType.Low.ToString.ToUpper
                        lowVulcAshAreas.Add(vulcAshArea)
                End Select
            Next

            For Each vulcAshArea In mediumVulcAshAreas
                ' Areas without shapes are skipped before a map item is created for them.
                If vulcAshArea.MapShapes.Count > 0 Then
                    MapItem = New clsMapItem(vulcAshArea)
                    DrawVulcAshArea(MapItem)
                End If
            Next

            For Each vulcAshArea In lowVulcAshAreas
                If vulcAshArea.MapShapes.Count > 0 Then
                    MapItem = New clsMapItem(vulcAshArea)
                    DrawVulcAshArea(MapItem)
                End If
            Next

            For Each vulcAshArea In highVulcAshAreas
                If vulcAshArea.MapShapes.Count > 0 Then
                    MapItem = New clsMapItem(vulcAshArea)
                    DrawVulcAshArea(MapItem)
                End If
            Next

        Catch ex As Exception
            Throw New Exception("Map - clsMAP", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Unwraps the item's payload as a volcanic-ash area and hands it to the overload that does the
    ''' drawing.
    ''' </summary>
    Private Function DrawVulcAshArea(ByVal MapItem As clsMapItem) As Boolean


        Try

            Dim VulcAshArea As clsVulcAshArea
            VulcAshArea = MapItem.Item
            Return DrawVulcAshArea(VulcAshArea)

        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function
    ''' <summary>
    ''' Each shape of the area that lies inside the map area is hatched at 50% in a colour chosen by
    ''' concentration: black for HIGH, red for MEDIUM, gray for LOW. For any other concentration the
    ''' region is still built and disposed, but nothing is filled.
    ''' </summary>
    Private Function DrawVulcAshArea(ByVal VulcashArea As clsVulcAshArea) As Boolean
        'Draws VulcAsh Area
        Dim MapShape As clsMapShape
        Dim region As Region
        Dim firstTime As Boolean
        firstTime = True

        Try
            If ViewHandler.DrawVulcAshAreas = False Then
                Exit Function
            End If

            With VulcashArea
                For Each MapShape In .MapShapes
                    If PPSData.FastroutingData.MapData.InsideMapArea(MapShape) = True Then
                        'Determine region
                        region = GetRegion(MapShape)
                        Select Case VulcashArea.Concentration.ToUpper()
                            Case "HIGH"
                                'high
                                FillRegionHatchBrush(region, HatchStyle.Percent50, Color.Transparent, Color.Black)
                            Case "MEDIUM"
                                'medium
                                FillRegionHatchBrush(region, HatchStyle.Percent50, Color.Transparent, Color.Red)
                            Case "LOW"
                                'low
                                FillRegionHatchBrush(region, HatchStyle.Percent50, Color.Transparent, Color.Gray)
                        End Select
                        region.Dispose()

                        If firstTime Then
                            DrawLabel(GetMapShapeCenter(MapShape), MapShape.LabelText, LabelSize, True, True, New Point(0, 0), Color.Black)
                        End If

                    End If
                Next
            End With
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

    Public Sub DrawNFZFromFile()

    End Sub

    ''' <summary>
    ''' Both endpoints are converted to screen points, and the line is drawn with a 3-pixel pen when
    ''' at least one end lies inside the map area. Drawing may therefore run off the visible edge.
    ''' </summary>
    Private Function DrawRubberbandLine(ByVal MapItem As clsMapItem) As Boolean
        'Draws rubberband line
        Dim Item As clsRubberbandLine
        Dim MapPoint As clsMapPoint
        Dim P(1) As Point
        Try
            Item = MapItem.Item

            MapPoint = PPSData.FastroutingData.MapData.NewMapPoint(Item.StartPosition)
            P(0) = New Point(MapPoint.x, MapPoint.y)
            MapPoint = PPSData.FastroutingData.MapData.NewMapPoint(Item.EndPosition)
            P(1) = New Point(MapPoint.x, MapPoint.y)

            If PPSData.FastroutingData.MapData.InsideMapArea(Item.StartPosition) OrElse PPSData.FastroutingData.MapData.InsideMapArea(Item.EndPosition) Then

                Using LinePen As New Pen(MapItem.Color, 3)
                    g.DrawLine(LinePen, P(0), P(1))
                End Using
            End If

        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

#End Region

#Region "Tools"

    ''' <summary>
    ''' Returns the time to fly the current route distance at the start speed, through the
    ''' TimeDistance overloads.
    ''' </summary>
    Public Function TimeRouteDistance() As Double
        Try
            TimeRouteDistance = TimeDistance(Me.RouteDistance)
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function


    Public Function TimeDistance(ByVal Distance As Double) As Double
        Try
            TimeDistance = TimeDistance(Distance, PPSData.FastroutingData.StartData.Speed)
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

    ''' <summary>
    ''' The calculation is done by a fresh clsPosition, so the units of the result are whatever its
    ''' TimeDistance uses for the given distance and speed.
    ''' </summary>
    Public Function TimeDistance(ByVal Distance As Double, ByVal Speed As Double) As Double
        Dim Pos As New clsPosition
        Try
            TimeDistance = Pos.TimeDistance(Distance, Speed)
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

    ''' <summary>
    ''' Returns the smaller angle between two courses. For example, 350 and 10 give an absolute
    ''' difference of 340, which is folded to 360-340 = 20. For inputs within 0 to 360 the result
    ''' lies between 0 and 180.
    ''' </summary>
    Public Function CourseDiff(ByVal FromCourse As Double, ByVal ToCourse As Double) As Double
        Dim ret As Double

        Try
            ret = Math.Abs(FromCourse - ToCourse)
            If ret > 180 Then
                ret = 360 - ret
            End If

            CourseDiff = ret
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function
    ''' <summary>
    ''' Cross-track distance of Pos from the great circle from departure to destination: asin(sin(d)
    ''' × sin(course to Pos − route course)), with d the angular distance from departure to Pos. The
    ''' result is converted to NM and made absolute, so which side of the track Pos lies on is lost.
    ''' </summary>
    Private Function DistFromGC(ByVal Pos As clsPosition) As Double
        'Calculates distance from Position to GC
        Dim CrseAC As Double
        Dim CrseACPos As Double
        Dim cdp As Double
        Try
            CrseAC = AngleRad(PPSData.FastroutingData.StartData.ADEP.Position.CourseTo(PPSData.FastroutingData.StartData.DEST.Position))
            CrseACPos = AngleRad(PPSData.FastroutingData.StartData.ADEP.Position.CourseTo(Pos))

            cdp = Math.Asin(Math.Sin(DistRad(PPSData.FastroutingData.StartData.ADEP.Position.GCDistanceTo(Pos))) * Math.Sin(CrseACPos - CrseAC))

            DistFromGC = Math.Abs(DistNM(cdp))
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

    ''' <summary>
    ''' One nautical mile is one arc minute, so 60 NM is 1 degree, which is about 0.01745 rad.
    ''' </summary>
    Public Function DistRad(ByVal DistNM As Double) As Double
        Try
            DistRad = ((Math.PI / 180) / 60) * DistNM
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

    ''' <summary>
    ''' Inverse of DistRad: one radian is 10800/π, about 3437.75 NM.
    ''' </summary>
    Public Function DistNM(ByVal DistRad As Double) As Double
        Try
            DistNM = ((180 * 60) / Math.PI) * DistRad
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

    Public Function AngleRad(ByVal AngleDeg As Double) As Double
        Try
            AngleRad = (Math.PI / 180) * AngleDeg
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

    Public Function AngleDeg(ByVal AngleRad As Double) As Double
        Try
            AngleDeg = (180 / Math.PI) * AngleRad
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

    ''' <summary>
    ''' True only when all four corner coordinates of the current map exactly equal the original
    ''' corners. Because the comparison is exact, any pan or zoom that moves a corner even slightly
    ''' gives False.
    ''' </summary>
    Public Function IsOrigScale() As Boolean
        Try
            If PPSData.FastroutingData.StartData.OrigBLPos.Latitude = PPSData.FastroutingData.MapData.BottomLeftPosition.Latitude AndAlso _
               PPSData.FastroutingData.StartData.OrigBLPos.Longitude = PPSData.FastroutingData.MapData.BottomLeftPosition.Longitude AndAlso _
               PPSData.FastroutingData.StartData.OrigTRPos.Latitude = PPSData.FastroutingData.MapData.TopRightPosition.Latitude AndAlso _
               PPSData.FastroutingData.StartData.OrigTRPos.Longitude = PPSData.FastroutingData.MapData.TopRightPosition.Longitude Then

                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            ' Unlike the other methods, only the exception's text is kept here, not the exception
            ' itself as an inner exception.
            Throw New Exception(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Tests whether Position lies inside an ellipse whose foci are the route ends. The point
    ''' passes when its distances to both ends add up to no more than (1 + buffer/100) times the
    ''' route length. For example, with a buffer of 10 and a 1000 NM route the limit is 1100, so
    ''' distances of 600 and 550, totalling 1150, fail. The VB "/" operator gives a Double, so a
    ''' buffer of 5 yields the factor 1.05.
    ''' </summary>
    Public Shared Function GCDistFromGCTrackLessThanBuffer(ByVal Position As clsPosition, ByVal GCStartPos As clsPosition, ByVal GCEndPos As clsPosition, ByVal OrigBLPos As clsPosition, ByVal OrigTRPos As clsPosition, ByVal GCRouteDistanceBuffer As Integer, ByVal GCRouteDistance As Double) As Boolean
        Try
            Dim ret As Boolean
            Dim distToEnd As Double
            ' When start and end are less than 1 apart the route has no usable length, so the
            ' original map corners and the distance between them serve as the foci and base length
            ' instead.
            If GCStartPos.GCDistanceTo(GCEndPos) < 1 Then
                Dim distFromStart As Double = OrigBLPos.GCDistanceTo(Position)
                distToEnd = OrigTRPos.GCDistanceTo(Position)
                If distFromStart + distToEnd > (1 + GCRouteDistanceBuffer / 100) * OrigBLPos.GCDistanceTo(OrigTRPos) Then
                    ret = False
                Else
                    ret = True
                End If
            Else
                Dim distFromStart As Double = GCStartPos.GCDistanceTo(Position)
                distToEnd = GCEndPos.GCDistanceTo(Position)
                If distFromStart + distToEnd > (1 + GCRouteDistanceBuffer / 100) * GCRouteDistance Then
                    ret = False
                Else
                    ret = True
                End If
            End If
            GCDistFromGCTrackLessThanBuffer = ret
        Catch ex As Exception
            Throw New Exception("GeneralData", ex)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Copies the new control size into the shared map data, so drawing done after the resize works
    ''' with the current dimensions.
    ''' </summary>
    Private Sub pPBox_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles pPBox.Resize
        Try
            PPSData.FastroutingData.MapData.MapWidth = MapWidth
            PPSData.FastroutingData.MapData.MapHeight = MapHeight
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Standard dispose pattern. When disposing, it releases the picture box, the graphics objects,
    ''' the label font and the cached bitmaps, and the null-conditional calls skip any that were
    ''' never created. A call with False releases nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            pPBox?.Dispose()
            g?.Dispose()
            ag?.Dispose()
            wg?.Dispose()
            ConnAg?.Dispose()
            LabelFont?.Dispose()
            _bit?.Dispose()
            _airwayLabelsBmp?.Dispose()
            _ConnAirwayLabelsBmp?.Dispose()
            _WindBmp?.Dispose()
            _RubberbandBit?.Dispose()
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' Finalization is suppressed because all cleanup has already run through Dispose(True).
        GC.SuppressFinalize(Me)
    End Sub

#Region "Sub-Classes"

    Partial Public Class WindSymbol
        Private _Shapes As List(Of Shape)
        Private _MainLine As Integer

        ''' <summary>
        ''' Returns the internal list itself rather than a copy, so callers that change it change
        ''' the symbol's shapes.
        ''' </summary>
        Public ReadOnly Property Shapes() As List(Of Shape)
            Get
                Return Me._Shapes
            End Get
        End Property


        ''' <summary>
        ''' Construction is passed entirely to Initialize with the wind speed and hemisphere, which
        ''' builds the symbol's shapes.
        ''' </summary>
        Public Sub New(ByVal WindSpeed As Integer, ByVal Hemisphere As String)
            Initialize(WindSpeed, Hemisphere)
        End Sub
    End Class

#End Region

End Class
