' Draws departure and arrival points, arrival procedures and ETOPS range circles onto the map. The
' public Draw…FromSQL routines fetch items for the destination or flight, collapse duplicates, and
' hand each one to a private helper. Each helper resolves the navigation record, projects the
' position with FastroutingData.MapData.NewMapPoint, then draws a shape and a label. The routines
' share FastroutingData (StartData, MapData, DataLists) and the ViewHandler toggles, and report
' progress through the Map_Action event. For ETOPS, the Guid overload builds a slash-delimited
' airport id list and passes it to the string overload. That overload draws circle tiers chosen by
' how many certifications the flight has.
Imports System.Drawing
Imports System.IO
Imports SelnoTix.Legacy
Imports SelnoTix.Legacy.MapItems
Imports SelnoTix.Legacy.NavItems
Imports SelnoTix.Utility.ASErrorHandling
Imports PPSData
Imports NAV = SelnoTix.Legacy.Navigation

Partial Public Class clsMap
    Implements IDisposable

#Region "Functions"

#Region "kopie"


    ''' <summary>
    ''' Returns False only for a Nothing point or when no navigation record is found. It returns
    ''' True otherwise, even when the point lies outside the map area or the DrawDepPoints toggle
    ''' suppresses drawing. A positive NAVNumber is loaded directly; otherwise the closest
    ''' navigation item is searched by identifier and position.
    ''' </summary>
    Private Function DrawSidPoint(sidPoint As clsSidPoint) As Boolean
        Try
            If sidPoint Is Nothing Then Return False

            Dim mi As clsMapItem
            If sidPoint.NAVNumber > 0 Then
                mi = LoadNAVFromSQL(sidPoint.NAVNumber, True)
            Else
                mi = FindClosestNAV(sidPoint.ID, sidPoint.Position, False)
            End If
            If mi Is Nothing Then Return False

            If FastroutingData.MapData.InsideMapArea(sidPoint.Position) Then
                Dim mp As clsMapPoint = FastroutingData.MapData.NewMapPoint(sidPoint.Position)
                Dim p As New Point(mp.x, mp.y)
                Dim mItem As New clsMapItem(sidPoint)
                mItem.Color = Colors.ArrPointsColor

                'Draw the shape
                If ViewHandler.DrawDepPoints Then
                    ' The shape comes from the SID data set selected by StartData.NAVDataSet, so
                    ' the current navigation data set decides the symbol geometry.
                    Dim shape As clsMapShape = FastroutingData.SIDData.Instance(FastroutingData.StartData.NAVDataSet).GetMapShape(sidPoint)
                    DrawMapShape(shape)
                    ' A zero X or Y screen coordinate is treated as "no usable projection", and
                    ' the label is skipped.
                    If Not (p.X = 0 OrElse p.Y = 0) Then
                        Dim title As String = sidPoint.ID
                        Dim size As SizeF
                        Using stringFormat As New StringFormat(), measureFont As New Font(LabelFont.FontFamily, LabelSize)
                            size = ag.MeasureString(title, measureFont, Me.Size, stringFormat)
                        End Using
                        ' With large items, only the " (DEP)" suffix is drawn, pushed right by the
                        ' identifier's measured width plus 5 pixels. For example, a width of 42.3
                        ' gives CInt(47.3) = 47. Otherwise the full "ID (DEP)" text is drawn at a
                        ' fixed offset of (10, -10).
                        If FastroutingData.Common.ItemSize = MapItemSize.Large Then
                            DrawLabel(p, " (DEP)", LabelSize, True, False, New Point(CInt(size.Width + 5), -10), Color.Black)
                        Else
                            DrawLabel(p, "{0} (DEP)".Sformated(title), LabelSize, True, False, New Point(10, -10), Color.Black)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Sformated is called with no arguments, so the message stays "Map - clsMap" and the
            ' original exception travels as the inner exception.
            Throw New Exception("Map - clsMap".Sformated(), ex)
        End Try
        Return True
    End Function


    ''' <summary>
    ''' Draws only the first point of each arrival procedure returned for the destination airport.
    ''' It does not draw the procedure legs. The elapsed milliseconds are reported through
    ''' Map_Action.
    ''' </summary>
    Public Sub DrawSTARFromSQL()
        Try
            Dim t0 As DateTime = DateTime.Now
            RaiseEvent Map_Action("Drawing STARs")
            ASLogManager.Instance.GetLogger(Me.GetType()).Debug("Drawing STAR")
            Dim MapItemList As List(Of clsMapItem) = NAVDataHelperInstance.GetSTARMapItemsForAirport(FastroutingData.StartData.DEST).ToList()

            Dim arrPointList As New Dictionary(Of Integer, clsStarPoint)
            For Each item As clsMapItem In From m In MapItemList Where TypeOf (m.Item) Is clsStarData
                Dim starPoint As clsStarPoint = CType(item.Item, clsStarData).FirstPoint
                ' NAVNumber is the key and the first occurrence wins. All points without a number
                ' (NAVNumber 0) share one key, so only the first of them is drawn.
                If Not arrPointList.ContainsKey(starPoint.NAVNumber) Then arrPointList.Add(starPoint.NAVNumber, starPoint)
            Next

            arrPointList.Values.ToList.ForEach(Sub(p) DrawStarPoint(p))
            Dim t1 As DateTime = DateTime.Now
            Dim ts As TimeSpan = t1.Subtract(t0)
            RaiseEvent Map_Action("STARs drawn. The process took " & ts.TotalMilliseconds.ToString & " milliseconds")
        Catch ex As Exception
            Throw New Exception("Map - clsMAP", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Null and empty lists give False. Otherwise the result is True as soon as one item is an
    ''' arrival rather than an approach.
    ''' </summary>
    Private Function DoesStarApproachListContainStars(starApproachList As List(Of clsMapItem)) As Boolean
        If starApproachList Is Nothing OrElse Not starApproachList.Any() Then
            Return False
        Else
            Return starApproachList.Any(Function(m) IsStarItem(m))
        End If
    End Function

    Private Function IsStarItem(mapItem As clsMapItem) As Boolean
        If mapItem Is Nothing OrElse mapItem.Item Is Nothing Then
            Return False
        Else
            ' TryCast leaves star as Nothing for any item that is not clsStarData, so other map
            ' items never count as arrivals.
            Dim star = TryCast(mapItem.Item, clsStarData)
            ' STARS have Item.IsApproach = 0
            ' approaches have Item.IsApproach  = 1
            If star Is Nothing Then
                Return False
            Else
                Return Not star.IsApproach
            End If
        End If
    End Function

    ''' <summary>
    ''' Mirror of IsStarItem: True only for clsStarData items whose IsApproach flag is set.
    ''' </summary>
    Private Function IsApproachItem(mapItem As clsMapItem) As Boolean
        If mapItem Is Nothing OrElse mapItem.Item Is Nothing Then
            Return False
        Else
            Dim approach = TryCast(mapItem.Item, clsStarData)
            If approach Is Nothing Then
                Return False
            Else
                Return approach.IsApproach
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns True at the first arrival point, of any STAR item, that lies inside the map area.
    ''' Null entries and non-STAR items are skipped, and a null list gives False.
    ''' </summary>
    Private Function ShouldDrawSTARItems(starList As List(Of clsMapItem)) As Boolean

        If starList Is Nothing Then
            Return False
        Else
            For Each star As clsStarData In From a In starList Where a IsNot Nothing AndAlso TypeOf a.Item Is clsStarData Select a.Item
                For Each arrPoint In star.ArrPoints
                    If FastroutingData.MapData.InsideMapArea(arrPoint.Position) Then Return True
                Next
            Next
        End If
        Return False
    End Function

    ''' <summary>
    ''' Runs only when IsSTARAvailable accepts the user, flight date, origin, destination, STAR id,
    ''' first point id and aircraft type. It projects each arrival point into Pts and appends the
    ''' destination. It then labels and registers the STAR's first arrival point. The function has
    ''' no Return statement, so its result is the default False.
    ''' </summary>
    Private Function DrawStar(MapItem As clsMapItem) As Boolean
        Try
            Dim DrawData As Boolean
            Dim PointNumber As Integer = 0
            Dim PointCounter As Integer = 0
            Dim FirstMapPoint As clsMapPoint = Nothing
            Dim strTime As DateTime = DateTime.Now
            Dim StarData As clsStarData = DirectCast(MapItem.Item, clsStarData)
            RaiseEvent Map_Action("Drawing STAR " & StarData.AptId & " - " & StarData.ID)
            If (IsSTARAvailable(m_CurrentUser, FastroutingData.StartData.STDDate, FastroutingData.StartData.ADEP, FastroutingData.StartData.DEST, StarData.ID, StarData.FirstPoint.ID, FastroutingData.StartData.ACFTType)) Then

                PointNumber = StarData.ArrPoints.Count
                ' VB array bounds are upper indexes, so Pts holds Count + 1 slots, the last one
                ' reserved for the destination. StarPos holds exactly Count slots.
                Dim Pts(PointNumber) As Point
                Dim StarPos(PointNumber - 1) As NAV.clsPosition
                RaiseEvent Map_Action("Iterating through ArrPoints")
                Dim DtStart1 As DateTime = Now()
                For i As Integer = 0 To StarData.ArrPoints.Count - 1
                    Dim Dt As DateTime = Now()
                    Dim sp As clsStarPoint = StarData.ArrPoints.Item(i)
                    StarPos(i) = sp.Position
                    Dim Dt2 As DateTime = Now()
                    Dt2.Subtract(Dt)
                    DrawData = True
                    ' The looked-up item is discarded here. The call is made only for its own
                    ' effects, using False where DrawStarPoint passes True.
                    If sp.NAVNumber > 0 Then
                        LoadNAVFromSQL(sp.NAVNumber, False)
                    Else
                        FindClosestNAV(sp.ID, sp.Position, False)
                    End If
                    Dt2 = Now()
                    Dt2.Subtract(Dt)
                    If Not FirstMapPoint Is Nothing Then
                        ' A point more than 500 great-circle units from the last accepted map
                        ' point is not projected. The previous map point is repeated instead.
                        ' Example: for A, B (600 from A), C (100 from A), Pts becomes A, A, C, and
                        ' C is measured against A.
                        If (sp.Position.GCDistanceTo(FirstMapPoint.Position) > 500.0) Then
                            DrawData = False
                        End If
                    End If
                    If DrawData Then
                        FirstMapPoint = FastroutingData.MapData.NewMapPoint(sp.Position)
                    End If
                    Dt2 = Now()
                    Dt2.Subtract(Dt)
                    ' FirstMapPoint is never Nothing here, because the first iteration always
                    ' accepts its point.
                    Pts(PointCounter) = New Point(FirstMapPoint.x, FirstMapPoint.y)
                    PointCounter += 1

                    Dt2 = Now()
                    Dim Ts As TimeSpan = Dt2.Subtract(Dt)
                    ' Any single point taking over 20 ms gets an extra slow-processing message
                    ' before the normal timing message.
                    If Ts.TotalMilliseconds > 20 Then
                        RaiseEvent Map_Action("This process took longer than expected")
                    End If
                    RaiseEvent Map_Action("ArrPoint processed. The process took " & Ts.TotalMilliseconds.ToString & " milliseconds")

                Next
                Dim DtEnd1 As DateTime = Now()
                Dim TsEnd As TimeSpan = DtEnd1.Subtract(DtStart1)
                RaiseEvent Map_Action("All ArrPoints processed. The process took " & TsEnd.TotalMilliseconds.ToString & " milliseconds")

                ' After the loop PointCounter equals ArrPoints.Count, so the destination fills the
                ' spare last slot of Pts.
                FirstMapPoint = FastroutingData.MapData.NewMapPoint(FastroutingData.StartData.DEST.Position)
                Pts(PointCounter) = New Point(FirstMapPoint.x, FirstMapPoint.y)
                RaiseEvent Map_Action("Drawing lines")

                Dim DtStart As DateTime = Now()
                ' Labelling depends on FirstPoint being on the map, but the label uses
                ' ArrPoints.Item(0) and its projected Pts(0).
                If FastroutingData.MapData.InsideMapArea(StarData.FirstPoint.Position) Then
                    Const Point_1 As Integer = 0
                    Dim sp As clsStarPoint = StarData.ArrPoints.Item(Point_1)
                    ' The arrival point is registered by identifier only once. The first STAR seen
                    ' for an identifier stays attached to it.
                    If Not FastroutingData.DataLists.ArrPoints.Contains(sp.ID) Then
                        FastroutingData.DataLists.ArrPoints.Add(sp.ID, StarData)
                    End If
                    Dim mItem As New clsMapItem(sp)
                    mItem.Color = Colors.ArrPointsColor
                    ' The label is drawn only when arrival points are switched on and neither
                    ' screen coordinate of the point is zero.
                    If ViewHandler.DrawArrPoints AndAlso Not (Pts(Point_1).X = 0 OrElse Pts(Point_1).Y = 0) Then
                        Dim title As String = sp.ID
                        Dim size As SizeF
                        Using stringFormat As New StringFormat(), measureFont As New Font(LabelFont.FontFamily, LabelSize)
                            size = ag.MeasureString(title, measureFont, Me.Size, stringFormat)
                        End Using
                        If FastroutingData.Common.ItemSize = MapItemSize.Large Then
                            DrawLabel(Pts(Point_1), " (ARR)", LabelSize, True, False, New Point(CInt(size.Width + 5), -10), Color.Black)
                        Else
                            DrawLabel(Pts(Point_1), title & " (ARR)", LabelSize, True, False, New Point(10, -10), Color.Black)
                        End If
                    End If
                End If

                Dim DtEnd As DateTime = Now()
                Dim Ts3 As TimeSpan = DtEnd.Subtract(DtStart)
                RaiseEvent Map_Action("Lines drawn. The process took " & Ts3.TotalMilliseconds.ToString & " milliseconds")
            End If

            Dim t1 As DateTime = DateTime.Now
            Dim totalTime As TimeSpan = t1.Subtract(strTime)
            RaiseEvent Map_Action("STAR drawn. The process took " & totalTime.TotalMilliseconds.ToString & " milliseconds for " & PointNumber.ToString & " points")

        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

    ''' <summary>
    ''' Same flow as DrawSTARFromSQL but sourced from the arrival-point query. The result is cast to
    ''' List(Of clsMapItem); any other returned type raises an exception that is wrapped below.
    ''' </summary>
    Public Sub DrawArrPointsFromSQL()
        Try
            Dim t0 As DateTime = DateTime.Now
            RaiseEvent Map_Action("Drawing ArrPoints")
            ASLogManager.Instance.GetLogger(Me.GetType()).Debug("Drawing ArrPoints")
            Dim MapItemList As List(Of clsMapItem) = CType(NAVDataHelperInstance.GetArrPointsMapItemsForAirport(FastroutingData.StartData.DEST), List(Of clsMapItem))

            'Zorg eerst dat elke arrPoint maar 1 keer wordt opgezocht
            Dim arrPointList As New Dictionary(Of Integer, clsStarPoint)
            For Each item As clsMapItem In From m In MapItemList Where TypeOf (m.Item) Is clsStarData
                Dim starPoint As clsStarPoint = CType(item.Item, clsStarData).FirstPoint
                If Not arrPointList.ContainsKey(starPoint.NAVNumber) Then arrPointList.Add(starPoint.NAVNumber, starPoint)
            Next

            arrPointList.Values.ToList.ForEach(Sub(p) DrawStarPoint(p))
            Dim t1 As DateTime = DateTime.Now
            Dim ts As TimeSpan = t1.Subtract(t0)
            RaiseEvent Map_Action("ArrPoints drawn. The process took " & ts.TotalMilliseconds.ToString & " milliseconds")

        Catch ex As Exception
            Throw New Exception("Map - clsMAP", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Arrival counterpart of DrawSidPoint. It uses the STAR data set, the DrawArrPoints toggle and
    ''' an " (ARR)" suffix, with the same return rules and label offsets.
    ''' </summary>
    Private Function DrawStarPoint(starPoint As clsStarPoint) As Boolean

        Try
            If starPoint Is Nothing Then Return False

            Dim mi As clsMapItem
            If starPoint.NAVNumber > 0 Then
                mi = LoadNAVFromSQL(starPoint.NAVNumber, True)
            Else
                mi = FindClosestNAV(starPoint.ID, starPoint.Position, False)
            End If
            If mi Is Nothing Then
                Return False
            End If

            If FastroutingData.MapData.InsideMapArea(starPoint.Position) Then
                Dim mp As clsMapPoint = FastroutingData.MapData.NewMapPoint(starPoint.Position)
                Dim p As New Point(mp.x, mp.y)
                Dim mItem As New clsMapItem(starPoint)
                mItem.Color = Colors.ArrPointsColor

                'Draw the shape
                If ViewHandler.DrawArrPoints Then
                    Dim shape As clsMapShape = FastroutingData.STARData.Instance(FastroutingData.StartData.NAVDataSet).GetMapShape(starPoint)
                    DrawMapShape(shape)
                    If Not (p.X = 0 OrElse p.Y = 0) Then
                        Dim title As String = starPoint.ID
                        Dim size As SizeF
                        Using stringFormat As New StringFormat(), measureFont As New Font(LabelFont.FontFamily, LabelSize)
                            size = ag.MeasureString(title, measureFont, Me.Size, stringFormat)
                        End Using
                        If FastroutingData.Common.ItemSize = MapItemSize.Large Then
                            DrawLabel(p, " (ARR)", LabelSize, True, False, New Point(CInt(size.Width + 5), -10), Color.Black)
                        Else
                            DrawLabel(p, "{0} (ARR)".Sformated(title), LabelSize, True, False, New Point(10, -10), Color.Black)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Throw New Exception("Map - clsMap".Sformated(), ex)
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Uses the current flight's unique id and its LoadAllApts setting.
    ''' </summary>
    Public Sub DrawETOPSFromSQL()
        Try
            DoDrawEtopsFromSQL(FastroutingData.StartData.UniqueFlightId, FastroutingData.Common.LoadAllApts)
        Catch ex As Exception
            Throw New Exception("Map - clsMAP", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing unless ETOPS circles are enabled. EropsRegions is cleared first. Airports come
    ''' from StartData.ETOPSAirportList when it is set. Otherwise they are loaded from a directory:
    ''' the temp directory for an empty Guid, else the flight's EROPS communication directory.
    ''' </summary>
    Public Sub DoDrawEtopsFromSQL(ByVal UniqueFlightId As Guid, ByVal LoadAllApts As Boolean)
        Dim EropsFile As New PPSData.clsEropsFile
        Dim EropsApts As List(Of clsEropsData)
        Dim EropsObj As clsEropsData
        Dim sb As New System.Text.StringBuilder
        Try
            If ViewHandler.DrawEropsCircles Then
                RaiseEvent Map_Action("Loading Etops airports")
                FastroutingData.DataLists.EropsRegions.Clear()
                If String.IsNullOrEmpty(FastroutingData.StartData.ETOPSAirportList) Then
                    Dim ETOPSDir As DirectoryInfo
                    If UniqueFlightId = Guid.Empty Then ETOPSDir = New DirectoryInfo(PPS2CBSettings.PPSTempDir) _
                    Else ETOPSDir = New DirectoryInfo(MFileLocationsManager.Instance.EROPSCommDir(UniqueFlightId))
                    EropsApts = EropsFile.Load(ETOPSDir)
                Else
                    EropsApts = New List(Of clsEropsData)

                    ' The comma split applies no trimming, so each raw entry, spaces included,
                    ' becomes one clsEropsData.
                    Dim arr() As String = FastroutingData.StartData.ETOPSAirportList.Split(","c)
                    For Each et As String In arr
                        EropsObj = New clsEropsData(et)
                        EropsApts.Add(EropsObj)
                    Next

                End If

                If Not EropsApts Is Nothing Then
                    For Each EropsObj In EropsApts
                        ' Each id gets a leading slash, and a closing slash is added below. Ids X
                        ' and Y give "/X/Y/".
                        sb.AppendFormat("/{0}", EropsObj.Id)
                    Next
                    RaiseEvent Map_Action("Etops airports loaded.")
                    ' Length 0 means no airports were found, so no drawing call is made.
                    If sb.Length > 1 Then
                        sb.Append("/")
                        ' The bounds passed cover the whole globe, from (-90, -180) to (90, 180).
                        DoDrawEtopsFromSQL(sb.ToString, LoadAllApts, New NAV.clsPosition(-90, -180), New NAV.clsPosition(90, 180))
                    End If
                End If
            End If
        Catch ex As Exception
            Throw New Exception("Map - clsMAP", ex)
        End Try
    End Sub

    ''' <summary>
    ''' The airports are resolved from the slash list, and up to three circle tiers are drawn per
    ''' airport depending on the certification count. With 3 or more, the ETOPS120 tier is drawn,
    ''' then both lower tiers. With 2, only OneToETOPS120Max and OneToETOPS120 are drawn. With 1,
    ''' only OneToETOPS120 is drawn.
    ''' </summary>
    Public Sub DoDrawEtopsFromSQL(ByVal IdList As String, ByVal LoadAllApts As Boolean, ByVal OrigBLPos As NAV.clsPosition, ByVal OrigTRPos As NAV.clsPosition)
        Dim mi As New List(Of clsMapItem)
        Dim mm As clsMapItem
        Dim EropsObj As clsEropsData
        Dim isFirstDraw As Boolean = False

        Try
            If ViewHandler.DrawEropsCircles Then

                ' EropsList is filled only while it starts empty, so later redraws never add
                ' duplicates.
                If FastroutingData.DataLists.EropsList.Count = 0 Then isFirstDraw = True
                mi = FindAPTs(IdList)

                Dim ETOPSs As Integer = FastroutingData.StartData.EtopsCertifications.Count

                If ETOPSs > 2 Then
                    For Each mm In mi
                        EropsObj = New clsEropsData(mm.Id, mm.Position)
                        DrawETOPSCircle(EropsObj, PPSData.ETOPSType.ETOPS120)
                        ' Airports are recorded only in the ETOPS120 pass, so EropsList stays
                        ' empty for flights with fewer than three certifications.
                        If isFirstDraw Then FastroutingData.DataLists.EropsList.Add(EropsObj)
                    Next
                End If

                If ETOPSs > 1 Then
                    For Each mm In mi
                        EropsObj = New clsEropsData(mm.Id, mm.Position)
                        DrawETOPSCircle(EropsObj, PPSData.ETOPSType.OneToETOPS120Max)
                    Next
                End If

                If ETOPSs > 0 Then
                    For Each mm In mi
                        EropsObj = New clsEropsData(mm.Id, mm.Position)
                        DrawETOPSCircle(EropsObj, PPSData.ETOPSType.OneToETOPS120)
                    Next
                End If
                RaiseEvent Map_Action("Etops circles drawn.")
            End If
        Catch ex As Exception
            Throw New Exception("Map - clsMAP", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns DrawMapShape's result only when circles are enabled and the shape touches the map
    ''' area. In every other case it falls through to the default False.
    ''' </summary>
    Private Function DrawETOPSCircle(ByVal EROPS As clsEropsData, ByVal [Type] As PPSData.ETOPSType) As Boolean
        Try
            If ViewHandler.DrawEropsCircles Then
                Dim shape As clsMapShape = GetETOPSMapShape(EROPS, [Type])
                If FastroutingData.MapData.InsideMapArea(shape) Then
                    Return DrawMapShape(shape)
                End If
            End If
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

    ''' <summary>
    ''' Builds a closed ring of 720 positions around the airport. Each position is placed at the
    ''' certification distance for the requested tier, on courses in half-degree steps. Tier index
    ''' 0, 1 and 2 map to OneToETOPS120, OneToETOPS120Max and ETOPS120.
    ''' </summary>
    Private Function GetETOPSMapShape(ByVal EROPS As clsEropsData, ByVal [Type] As PPSData.ETOPSType) As clsMapShape
        Dim shape As New clsMapShape
        Try
            shape.Type = MapItemType.ETOPS
            shape.SubType = [Type].ToString()
            Dim pos As NAV.clsPosition
            For i As Integer = 0 To 719
                ' If the matching DrawEtops toggle is off, no branch adds positions, and the shape
                ' is returned empty.
                If [Type] = PPSData.ETOPSType.OneToETOPS120 AndAlso ViewHandler.DrawEtops0 Then
                    ' i / 2 is floating division in VB, so i = 3 gives a course of 1.5 and i = 719
                    ' gives 359.5.
                    pos = EROPS.Position.DistanceCourse(FastroutingData.StartData.EtopsCertifications(0).Distance, i / 2)
                    shape.Positions.Add(pos)
                ElseIf [Type] = PPSData.ETOPSType.OneToETOPS120Max AndAlso ViewHandler.DrawEtops1 Then
                    pos = EROPS.Position.DistanceCourse(FastroutingData.StartData.EtopsCertifications(1).Distance, i / 2)
                    shape.Positions.Add(pos)
                ElseIf [Type] = PPSData.ETOPSType.ETOPS120 AndAlso ViewHandler.DrawEtops2 Then
                    pos = EROPS.Position.DistanceCourse(FastroutingData.StartData.EtopsCertifications(2).Distance, i / 2)
                    shape.Positions.Add(pos)
                End If
            Next
            Return shape
        Catch ex As Exception
            ' Rethrows with the original exception's full text as the message, without setting an
            ' inner exception.
            Throw New Exception(ex.ToString())
        End Try
    End Function

#End Region

#End Region

End Class
