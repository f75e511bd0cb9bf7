' Draws the map overlays and checks airway availability for the current flight, reading route
' inputs such as ADEP, DEST, STD, flight level, speed and the OrigBLPos/OrigTRPos corners from
' FastroutingData.StartData. Geographic positions are projected to pixels with
' FastroutingData.MapData.NewMapPoint and painted on the shared graphics g, except wind symbols,
' which go on wg. DrawWind first calls tjekWindData; if that fails it shows a message and clears
' ViewHandler.DrawWind, which also makes UpdateWindGraphics skip. Almost every method wraps any
' failure in a new Exception with a fixed "Map - clsMap" style message and the original as
' InnerException.
Imports SelnoTix.Legacy.Navigation
Imports SelnoTix.Legacy.NavItems
Imports SelnoTix.Legacy.MapItems
Imports SelnoTix.Legacy.PPS2CBSettings
Imports SelnoTix.NavigationDatabase.Interfaces
Imports Grb2Fastrouting
Imports PPSData

Partial Public Class clsMap
    Implements IDisposable

    ''' <summary>
    ''' Returns False when the airway is not found or the navigation helper reports it closed.
    ''' Otherwise it walks each pair of consecutive segments and passes the earlier segment and the
    ''' later segment's PtId to CDRClosure. It returns False the first time CDRClosure returns -1
    ''' and currPtId no longer equals origPtId. CDRClosure is given the route-wide start data, not
    ''' this method's flightLevel argument.
    ''' </summary>
    Private Function IsAirwayOpen(airwayId As String, std As Date, fromPoint As IPoint, toPoint As IPoint, flightLevel As Integer, loadTacanRoutes As Boolean) As Boolean

        Dim nawAirway As clsAirWay = NavigationDataHelperInstance.FindAirway(airwayId, fromPoint.Identifier, toPoint.Identifier, flightLevel, loadTacanRoutes)
        If nawAirway Is Nothing Then Return False
        If Not NavigationDataHelperInstance.IsAirwayOpen(nawAirway, fromPoint, toPoint, flightLevel, FastroutingData.StartData.ADEP, FastroutingData.StartData.DEST) Then
            Return False
        End If

        Dim lastSegment As clsAirWaySegment = Nothing
        ' Initialising with Nothing gives 0 and False, so neither marks a closure until the loop
        ' sets them.
        Dim startSegment As Integer = Nothing

        Dim ReturnCDR2 As Integer = Nothing
        Dim CDR2ClosedStartSegment As Boolean = Nothing

        Dim origPtId As String
        Dim currPtId As String

        ' The first segment only becomes lastSegment, so with N segments CDRClosure runs N-1
        ' times. An airway with zero or one segment returns True.
        For Each seg As clsAirWaySegment In nawAirway.AwySegments

            If lastSegment IsNot Nothing Then

                origPtId = seg.PtId
                currPtId = origPtId

                ReturnCDR2 = CDRClosure(FastroutingData.StartData.ADEP, FastroutingData.StartData.DEST, FastroutingData.StartData.STDDate, lastSegment, currPtId, FastroutingData.StartData.FlightLevel, FastroutingData.StartData.StartUpMode, loadTacanRoutes,
                                        FastroutingData.StartData.OrigBLPos, FastroutingData.StartData.OrigTRPos, FastroutingData.StartData.DrawWeekendRoutes, FastroutingData.StartData.Speed, FastroutingData.StartData.CDR2Closed)

                ' currPtId can differ from origPtId only if CDRClosure changes it through its
                ' parameter, since both start as the same PtId.
                If ReturnCDR2 = -1 And (currPtId <> origPtId) Then

                    CDR2ClosedStartSegment = True

                End If

                ' Once the flag is set, startSegment becomes -1 and the check below returns in
                ' this same pass, so the reset that follows never influences a later segment.
                If CDR2ClosedStartSegment = True Then
                    startSegment = -1
                End If

                If CDR2ClosedStartSegment = True And (currPtId = origPtId) Then
                    CDR2ClosedStartSegment = False
                End If

                If startSegment = -1 Then
                    Return False
                End If
            End If

            lastSegment = seg
        Next

        Return True
    End Function

    ''' <summary>
    ''' Outlines every FIR/UIR first, then draws the avoided ones again on top with a hatch. Because
    ''' of that order, the hatching stays visible over the outlines.
    ''' </summary>
    Public Sub DrawFIRFromSQL()
        Try
            Dim firList = NAVDataHelperInstance.GetFIRUIRList()
            For Each f In firList
                DrawFIRShape(f, False)
            Next

            If Not String.IsNullOrEmpty(FastroutingData.StartData.AvoidFIR) Then
                ' Normalises the avoid list to slash-separated tokens with a slash at each end.
                ' For example "EDGG, EK  LF" becomes "EDGG,/EK//LF", then "EDGG//EK//LF", then
                ' "EDGG/EK/LF", and finally "/EDGG/EK/LF/".
                Dim AvoidFirs As String = FastroutingData.StartData.AvoidFIR.Replace(" ", "/")
                AvoidFirs = AvoidFirs.Replace(",", "/")
                AvoidFirs = AvoidFirs.Replace("//", "/")
                AvoidFirs = "/" & AvoidFirs & "/"

                ' The hatch pass runs even when ViewHandler.DrawFIR is off, because DrawFIRShape
                ' only applies that switch to non-avoided shapes.
                For Each f In firList.Where(Function(p) CheckAvoidFIR(p, AvoidFirs))
                    DrawFIRShape(f, True)
                Next
            End If

        Catch ex As Exception
            Throw New Exception("Map - clsMAP", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Matches the full ICAO code or its 1, 2 or 3 character prefix as a whole slash-delimited
    ''' token. For example, FIRIcao "EDGG" matches an avoid string of "/ED/" through its 2-character
    ''' prefix. Codes shorter than 3 characters make Substring throw.
    ''' </summary>
    Private Function CheckAvoidFIR(firShape As clsFIRShape, avoidFirString As String) As Boolean
        If avoidFirString.IndexOf("/" & firShape.FIRIcao & "/", StringComparison.Ordinal) >= 0 OrElse
           avoidFirString.IndexOf("/" & firShape.FIRIcao.Substring(0, 3) & "/", StringComparison.Ordinal) >= 0 OrElse
           avoidFirString.IndexOf("/" & firShape.FIRIcao.Substring(0, 2) & "/", StringComparison.Ordinal) >= 0 OrElse
           avoidFirString.IndexOf("/" & firShape.FIRIcao.Substring(0, 1) & "/", StringComparison.Ordinal) >= 0 Then
            Return True
        Else
            Return False
        End If

    End Function

    Private Function DrawFIRShape(MapItem As clsMapItem, AvoidFIR As Boolean) As Boolean
        Try

            ' A MapItem whose Item is not a clsFIRShape fails the cast, and the failure is
            ' rethrown wrapped.
            Dim FIRShape As clsFIRShape = CType(MapItem.Item, clsFIRShape)
            Return DrawFIRShape(FIRShape, AvoidFIR)
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

    Private Function DrawFIRShape(FIRShape As clsFIRShape, AvoidFIR As Boolean) As Boolean
        Try

            ' When the FIR layer is off, only avoided FIRs are still drawn, and shapes outside the
            ' visible map area are skipped.
            If Not ViewHandler.DrawFIR AndAlso Not AvoidFIR Then Return Nothing
            Dim mapShape As clsMapShape = FastroutingData.FIRData.GetFIRMapShape(FIRShape)
            If Not FastroutingData.MapData.InsideMapArea(mapShape) Then Return Nothing

            If AvoidFIR Then
                ' The avoided FIR is filled with a 50 percent red hatch over a transparent
                ' background, so the underlying map shows through. The Region is disposed right
                ' after the fill.
                Dim R As Region = GetRegion(mapShape)
                FillRegionHatchBrush(R, Drawing2D.HatchStyle.Percent50, Color.Transparent, Color.Red)
                R.Dispose()
            Else
                Dim points() As Point
                ' Shapes that cross the date line take the GetPointList overload with an extra
                ' argument of 1 to build their outline points.
                If MapShapeCrossingDateLine(mapShape) Then
                    points = GetPointList(mapShape, 1)
                Else
                    points = GetPointList(mapShape)
                End If
                Using linePen As New Pen(mapShape.LineColor)
                    g.DrawPolygon(linePen, points)
                End Using
            End If

        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

    Public Sub DrawPAXInfoFromSQL()
        Try
            ' Delegates to the loader instance selected by the current NAVDataSet.
            PaxInfoDataLoader.Instance(FastroutingData.StartData.NAVDataSet).DoDrawPAXInfoFromSQL()
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    Private Function DrawPaxInfo(PaxInfo As clsPaxInfo) As Boolean
        Try
            Dim DrawText As String
            ' A City is drawn as a two-line label with Text2 above Text1, offset 10 px right and
            ' 10 px up, plus a 10x10 Firebrick square centred on the point.
            If PaxInfo.Type = "City" Then
                DrawText = PaxInfo.Text2 & vbCrLf & PaxInfo.Text1
                Dim Center As clsMapPoint = FastroutingData.MapData.NewMapPoint(PaxInfo.Position)
                DrawLabel(New Point(Center.x, Center.y), DrawText, LabelSize, New Point(10, -10))
                g.FillRectangle(Brushes.Firebrick, Center.x - 5, Center.y - 5, 10, 10)
            End If
            If PaxInfo.Type = "Ocean" Then
                DrawText = PaxInfo.Text1
                Dim Center As clsMapPoint = FastroutingData.MapData.NewMapPoint(PaxInfo.Position)
                ' Font size is 12 by default, 20 if the name contains "ocean" and 10 if it
                ' contains "strait", ignoring case. "ocean" is tested first, so a name containing
                ' both words gets 20.
                Dim FontSize As Integer = 12
                If PaxInfo.Text1.ToLower.IndexOf("ocean") >= 0 Then
                    FontSize = 20
                ElseIf PaxInfo.Text1.ToLower.IndexOf("strait") >= 0 Then
                    FontSize = 10
                End If
                DrawLabel(New Point(Center.x, Center.y), DrawText, FontSize, False, False, New Point(0, 0), Color.BlueViolet)
            End If

            Return True
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

    Public Sub DrawWind()
        Dim tmpList As New ArrayList
        Dim MP As MetPoint
        Dim WindPosLat As Double
        Dim WindPosLon As Double
        Dim WindPosTime As DateTime
        Dim MP2 As MapProcess = New MapProcess
        Try
            ' Wind loading is skipped entirely when the wind layer is off. The data check happens
            ' before any met data is fetched for the grid.
            If Not ViewHandler.DrawWind Then Exit Sub
            Dim tmpDir As String = MetDir
            ' Guarantees a trailing backslash before the directory is passed to the met
            ' controller.
            If Not tmpDir.EndsWith("\") Then tmpDir = tmpDir + "\"

            Dim metCtrl As New Grb2FstController(tmpDir)

            MP2.Start("Loading Wind data")

            ' Progress text from MapProcess is reported to listeners through the Map_Action event,
            ' both at start and at finish.
            RaiseEvent Map_Action(MP2.ToString())

            If Not tjekWindData() Then
                MsgBox("No wind-data available at the time of the flight")
                ViewHandler.DrawWind = False
                Exit Sub
            End If

            'Set first calculated windpos to STD
            Dim tmpSTD As Date = FastroutingData.StartData.STDDate
            Dim tmpLevel As Integer = FastroutingData.StartData.FlightLevel

            ' Each wind position is rounded to whole degrees with CInt, which uses banker's
            ' rounding, so 2.5 becomes 2. Its time is STD plus the great-circle minutes from ADEP
            ' at StartData.Speed. Every point uses the start flight level.
            For Each p As clsPosition In WindPositions
                WindPosLat = CInt(p.Latitude)
                If WindPosLat = 0 Then WindPosLat += 0.1 'Prevent Lat=0, point will be gray sometimes
                WindPosLon = CInt(p.Longitude)
                WindPosTime = tmpSTD.AddMinutes(FastroutingData.StartData.ADEP.Position.GCTimeToPos(p, FastroutingData.StartData.Speed))
                MP = New MetPoint(WindPosLat, WindPosLon, tmpLevel, WindPosTime)

                tmpList.Add(MP)
            Next

            ' The met controller returns the list filled with wind direction and speed. Drawing
            ' rounds LAT/LON back to integers, so the 0.1 nudge is undone for display.
            tmpList = metCtrl.GetMetData_Array(tmpList)

            For Each p As MetPoint In tmpList
                DrawWindPoint(CInt(p.LAT), CInt(p.LON), p.WindDirection, p.WindSpeed)
            Next

            MP2.Stop("Wind data loaded.")
            RaiseEvent Map_Action(MP2.ToString())

        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns False if any of six sample points comes back with direction and speed both 999. The
    ''' points are ADEP at STD, DEST, OrigBLPos, OrigTRPos and the two mixed corners (TR latitude
    ''' with BL longitude, and BL latitude with TR longitude). Each point is timed by its
    ''' great-circle time from ADEP.
    ''' </summary>
    Function tjekWindData() As Boolean
        Dim tmpList As New ArrayList
        Dim MP As MetPoint
        Dim WindPosLat As Double
        Dim WindPosLon As Double
        Dim WindPosTime As DateTime
        Dim result As Boolean = True
        Try
            Dim tmpDir As String = MetDir
            If Not tmpDir.EndsWith("\") Then tmpDir = tmpDir + "\"

            Dim metctrl As New Grb2Fastrouting.Grb2FstController(tmpDir)
            'Set first calculated windpos to STD
            Dim tmpSTD As Date = FastroutingData.StartData.STDDate
            Dim tmpLevel As Integer = FastroutingData.StartData.FlightLevel

            'Prevent Lat=0, which will make the point gray sometimes
            WindPosLat = CInt(FastroutingData.StartData.ADEP.Position.Latitude)
            ' Rounded latitudes of 0 and -90 move up by 0.1 and 90 moves down by 0.1. For example,
            ' an ADEP at 89.6 rounds to 90 and is sent as 89.9.
            If WindPosLat = 0 OrElse WindPosLat = -90 Then
                WindPosLat += 0.1
            ElseIf WindPosLat = 90 Then
                WindPosLat -= 0.1
            End If

            WindPosLon = CInt(FastroutingData.StartData.ADEP.Position.Longitude)
            WindPosTime = tmpSTD
            MP = New MetPoint(WindPosLat, WindPosLon, tmpLevel, WindPosTime)
            tmpList.Add(MP)

            WindPosLat = CInt(FastroutingData.StartData.DEST.Position.Latitude)
            If WindPosLat = 0 OrElse WindPosLat = -90 Then
                WindPosLat += 0.1 'Prevent Lat=0, point will be gray sometimes
            ElseIf WindPosLat = 90 Then
                WindPosLat -= 0.1
            End If
            WindPosLon = CInt(FastroutingData.StartData.DEST.Position.Longitude)
            WindPosTime = tmpSTD.AddMinutes(FastroutingData.StartData.ADEP.Position.GCTimeToPos(FastroutingData.StartData.DEST.Position, FastroutingData.StartData.Speed))
            MP = New MetPoint(WindPosLat, WindPosLon, tmpLevel, WindPosTime)
            tmpList.Add(MP)

            WindPosLat = CInt(FastroutingData.StartData.OrigBLPos.Latitude)
            If WindPosLat = 0 OrElse WindPosLat = -90 Then
                WindPosLat += 0.1 'Prevent Lat=0, point will be gray sometimes
            ElseIf WindPosLat = 90 Then
                WindPosLat -= 0.1
            End If
            WindPosLon = CInt(FastroutingData.StartData.OrigBLPos.Longitude)
            WindPosTime = tmpSTD.AddMinutes(FastroutingData.StartData.ADEP.Position.GCTimeToPos(FastroutingData.StartData.OrigBLPos, FastroutingData.StartData.Speed))
            MP = New MetPoint(WindPosLat, WindPosLon, tmpLevel, WindPosTime)
            tmpList.Add(MP)

            WindPosLat = CInt(FastroutingData.StartData.OrigTRPos.Latitude)
            If WindPosLat = 0 OrElse WindPosLat = -90 Then
                WindPosLat += 0.1 'Prevent Lat=0, point will be gray sometimes
            ElseIf WindPosLat = 90 Then
                WindPosLat -= 0.1
            End If
            ' Pairs the OrigTRPos latitude with the OrigBLPos longitude, which is the same corner
            ' whose time is computed on the next line.
            WindPosLon = CInt(FastroutingData.StartData.OrigBLPos.Longitude)
            WindPosTime = tmpSTD.AddMinutes(FastroutingData.StartData.ADEP.Position.GCTimeToPos(New clsPosition(FastroutingData.StartData.OrigTRPos.Latitude, FastroutingData.StartData.OrigBLPos.Longitude), FastroutingData.StartData.Speed))
            MP = New MetPoint(WindPosLat, WindPosLon, tmpLevel, WindPosTime)
            tmpList.Add(MP)

            WindPosLat = CInt(FastroutingData.StartData.OrigTRPos.Latitude)
            If WindPosLat = 0 OrElse WindPosLat = -90 Then
                WindPosLat += 0.1 'Prevent Lat=0, point will be gray sometimes
            ElseIf WindPosLat = 90 Then
                WindPosLat -= 0.1
            End If
            WindPosLon = CInt(FastroutingData.StartData.OrigTRPos.Longitude)
            WindPosTime = tmpSTD.AddMinutes(FastroutingData.StartData.ADEP.Position.GCTimeToPos(FastroutingData.StartData.OrigTRPos, FastroutingData.StartData.Speed))
            MP = New MetPoint(WindPosLat, WindPosLon, tmpLevel, WindPosTime)
            tmpList.Add(MP)

            WindPosLat = CInt(FastroutingData.StartData.OrigBLPos.Latitude)
            If WindPosLat = 0 OrElse WindPosLat = -90 Then
                WindPosLat += 0.1 'Prevent Lat=0, point will be gray sometimes
            ElseIf WindPosLat = 90 Then
                WindPosLat -= 0.1
            End If
            WindPosLon = CInt(FastroutingData.StartData.OrigTRPos.Longitude)
            WindPosTime = tmpSTD.AddMinutes(FastroutingData.StartData.ADEP.Position.GCTimeToPos(New clsPosition(FastroutingData.StartData.OrigBLPos.Latitude, FastroutingData.StartData.OrigTRPos.Longitude), FastroutingData.StartData.Speed))
            MP = New MetPoint(WindPosLat, WindPosLon, tmpLevel, WindPosTime)
            tmpList.Add(MP)

            tmpList = metctrl.GetMetData_Array(tmpList)

            For Each p As MetPoint In tmpList
                ' A single point that reports 999 for both direction and speed makes the whole
                ' check fail, while the loop still looks at every point.
                If p.WindDirection = 999 AndAlso p.WindSpeed = 999 Then
                    result = False
                End If
            Next
            Return result

        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

    Sub DrawWindPoint(Lat As Integer, Lon As Integer, Direction As Integer, Speed As Integer)

        Dim Offset As New Point(+10, -10)
        Dim Center As clsMapPoint
        Dim Hemishere As String
        Try
            ' Projects the whole-degree position and draws only when it lies inside the visible
            ' map area.
            Center = FastroutingData.MapData.NewMapPoint(New clsPosition(Lat, Lon))

            Dim defaultPen As Pen = Pens.Black
            If FastroutingData.MapData.InsideMapArea(Center.Position) Then
                Using windMatrix As New Drawing2D.Matrix
                    ' Translating to the pixel centre and then rotating by Direction degrees lets
                    ' the symbol shapes, defined around the origin, appear turned at the wind
                    ' point.
                    windMatrix.Translate(Center.x, Center.y)
                    windMatrix.Rotate(Direction) 'Wind goes from
                    wg.Transform = windMatrix
                    ' Latitude 0 counts as northern hemisphere. The hemisphere string is passed to
                    ' WindSymbol together with the speed to pick the symbol shapes.
                    If Lat >= 0 Then Hemishere = "N" Else Hemishere = "S"
                    If Lat = 0 Then Direction *= 1
                    Dim S As WindSymbol = GetWindSymbol(Speed, Hemishere)

                    For Each windShape As Shape In S.Shapes
                        Dim points() As Point = windShape.Points
                        ' Filled shapes are painted solid gray and the others are outlined in
                        ' gray.
                        If windShape.Fill Then
                            wg.FillPolygon(Brushes.Gray, points)
                        Else
                            wg.DrawPolygon(Pens.Gray, points)
                        End If
                    Next
                    ' The transform is reset and reassigned so that later drawing on wg is not
                    ' translated or rotated.
                    windMatrix.Reset()
                    wg.Transform = windMatrix
                End Using
            End If

        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    Public Function GetWindSymbol(windSpeed As Integer, Hemisphere As String) As WindSymbol
        Try
            Return New WindSymbol(windSpeed, Hemisphere)
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

    Public Sub UpdateWindGraphics()
        Try
            If Not ViewHandler.DrawWind Then Exit Sub
            ' Copies the cached _WindBmp onto g at the top-left corner, and only while the wind
            ' layer is enabled.
            g.DrawImage(_WindBmp, New Point(0, 0))
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    Public Sub DrawUserGraphics()
        Try
            For Each UserGraphic As clsUserGraphics In FastroutingData.DataLists.UserGraphics
                ' Type matching ignores case. Types other than ARC, RADIAL, UDWP and BULLSEYE are
                ' skipped without error.
                Select Case UserGraphic.Type.ToUpper
                    Case "ARC"
                        DrawArc(UserGraphic)
                    Case "RADIAL"
                        DrawRadial(UserGraphic)
                    Case "UDWP"
                        DrawUDWP(UserGraphic)
                    Case "BULLSEYE"
                        DrawBullsEye(UserGraphic)
                End Select
            Next

        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Sub

    Public Function DrawRadial(UserGraphics As clsUserGraphics) As Boolean
        Dim Points(1) As Point
        Try
            Dim Pos As clsMapPoint = FastroutingData.MapData.NewMapPoint(UserGraphics.Position)
            Points(0) = New Point(Pos.x, Pos.y)
            ' The end point lies Distance away along course Radial from the position, and the two
            ' projected points are joined by a straight 1 px black line.
            Pos = FastroutingData.MapData.NewMapPoint(UserGraphics.Position.DistanceCourse(UserGraphics.Distance, UserGraphics.Radial))
            Points(1) = New Point(Pos.x, Pos.y)
            Using radialPen As New Pen(Color.Black, 1)
                g.DrawLine(radialPen, Points(0), Points(1))
            End Using
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

    Public Function DrawArc(UserGraphics As clsUserGraphics) As Boolean
        Dim Points(719) As Point
        Try
            ' i/2 is floating-point division, giving courses 0, 0.5, 1 up to 359.5. DrawPolygon
            ' closes the last point back to the first, which completes the circle.
            For i = 0 To 719
                Dim Pos As clsMapPoint = FastroutingData.MapData.NewMapPoint(UserGraphics.Position.DistanceCourse(UserGraphics.Distance, i / 2))
                Points(i) = New Point(Pos.x, Pos.y)
            Next
            g.DrawPolygon(Pens.Black, Points)
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

    Private Function DrawGridLine(GridLine As clsGridLine) As Boolean
        Dim i As Integer = 0
        Try
            Dim np As Integer = GridLine.Positions.Length
            Dim P(np - 1) As Point
            Dim Pos(np - 1) As clsPosition

            For pp As Integer = 0 To GridLine.Positions.Length - 1
                Pos(pp) = GridLine.Positions(pp)
            Next

            ' Every position is projected, but only the segment between the first two is drawn. A
            ' grid line with fewer than two positions fails on P(1).
            For pp As Integer = 0 To GridLine.Positions.Length - 1
                Dim ptmp As clsMapPoint = FastroutingData.MapData.NewMapPoint(GridLine.Positions(pp))
                P(i) = New Point(ptmp.x, ptmp.y)
                i += 1
            Next
            Using gridPen As New Pen(Colors.GridLineColor)
                g.DrawLine(gridPen, P(0), P(1))
            End Using
            ' An Id with N or S after its first character is treated as a latitude line and
            ' labelled at the left edge, at the line's y. For example, "45N" has N at index 2. Any
            ' other Id is labelled at the top edge at the line's x.
            If GridLine.Id.IndexOf("N") > 0 OrElse GridLine.Id.IndexOf("S") > 0 Then
                DrawLabel(New Point(0, P(0).Y), GridLine.Id, LabelSize, New Point(2, 2))
            Else
                DrawLabel(New Point(P(0).X, 0), GridLine.Id, LabelSize, New Point(0, 2))
            End If
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

    Private Function DrawGreatCircleLine(MapItem As clsMapItem) As Boolean
        Dim Points(1) As Point
        Try
            If ViewHandler.DrawGreatcircle = True Then
                Dim GreatCircleLine As clsGreatCircleLine = CType(MapItem.Item, clsGreatCircleLine)
                Dim p As clsMapPoint = FastroutingData.MapData.NewMapPoint(GreatCircleLine.StartPosition)
                Points(0) = New Point(p.x, p.y)
                p = FastroutingData.MapData.NewMapPoint(GreatCircleLine.EndPosition)
                Points(1) = New Point(p.x, p.y)
                ' The line is drawn when either endpoint is inside the map area, as a straight
                ' pixel line between the projected ends rather than a curved path.
                If FastroutingData.MapData.InsideMapArea(GreatCircleLine.StartPosition) OrElse FastroutingData.MapData.InsideMapArea(GreatCircleLine.EndPosition) Then
                    Using linePen As New Pen(MapItem.Color)
                        g.DrawLine(linePen, Points(0), Points(1))
                    End Using
                End If
            End If
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

    Private Function DrawBullsEye(P As Point) As Boolean
        Try
            Using innerPen As New Pen(Color.Red), outerPen As New Pen(Color.Yellow)
                ' Draws two concentric rings, an inner one of radius 10 px and an outer one of 15
                ' px, around the point.
                g.DrawEllipse(innerPen, P.X - 10, P.Y - 10, 20, 20)
                g.DrawEllipse(outerPen, P.X - 15, P.Y - 15, 30, 30)
            End Using
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

    Private Function DrawBullsEye(MapItem As clsMapItem) As Boolean
        Try
            Dim f As clsMapPoint = FastroutingData.MapData.NewMapPoint(MapItem.Position)
            ' Stores the projected point on the map item. The inner ring uses the item's colour,
            ' while the outer ring is always yellow.
            MapItem.MapPoint = f
            Using innerPen As New Pen(MapItem.Color), outerPen As New Pen(Color.Yellow)
                g.DrawEllipse(innerPen, f.x - 10, f.y - 10, 20, 20)
                g.DrawEllipse(outerPen, f.x - 15, f.y - 15, 30, 30)
            End Using
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

    Public Function DrawBullsEye(UserGraphics As clsUserGraphics) As Boolean
        Try
            ' Wraps the user graphic in a temporary clsUDWP and clsMapItem so that it goes through
            ' the map-item bullseye drawing.
            Dim tmpUDWP As New clsUDWP(UserGraphics.Position, UserGraphics.Id)
            Dim tmpMapItem As New clsMapItem(tmpUDWP)
            Return DrawBullsEye(tmpMapItem)
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function
End Class
