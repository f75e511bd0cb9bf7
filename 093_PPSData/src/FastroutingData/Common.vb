' Holds process-wide shared state and fixed defaults for the fast-routing map data, together with
' unit-conversion and list helpers. Every member is Shared, so all callers read and write the same
' values, and nothing here locks them. The Default properties are read-only constants, while the
' other properties are plain settable slots that callers fill before use. AddToSortList keeps
' distance-ordered lists by inserting each entry in place. ListContainsPoint relies on
' CompareMapItemWithPoint, which in turn relies on ComparePositions to turn both coordinates into
' clsPosition before they are compared.
Option Explicit On

Imports SelnoTix.Legacy
Imports SelnoTix.NavigationDatabase
Imports Utility = SelnoTix.Utility

Namespace FastroutingData

    ''' <summary>
    ''' Never instantiated for state; all data lives in Shared fields, so a value set by one caller
    ''' is seen by every other caller in the process.
    ''' </summary>
    Public Class Common

#Region "Properties"

        ''' <summary>
        ''' Public shared field with no property wrapper, so any caller may replace it at any time.
        ''' </summary>
        Public Shared CurrentItem As MapItems.clsMapItem

        ''' <summary>
        ''' The two corners are stored twice, as map points and as positions, and the setters are
        ''' independent, so setting one form does not update the other; callers must set both forms
        ''' themselves.
        ''' </summary>
        Private Shared _ItemSize As MapItems.MapItemSize
        Public Shared Property ItemSize() As MapItems.MapItemSize
            Get
                Return _ItemSize
            End Get
            Set(ByVal value As MapItems.MapItemSize)
                _ItemSize = value
            End Set
        End Property

        Private Shared _BottomLeftPoint As MapItems.clsMapPoint
        Public Shared Property BottomLeftPoint() As MapItems.clsMapPoint
            Get
                Return _BottomLeftPoint
            End Get
            Set(ByVal value As MapItems.clsMapPoint)
                _BottomLeftPoint = value
            End Set
        End Property

        Private Shared _BottomLeftPosition As Navigation.clsPosition
        Public Shared Property BottomLeftPosition() As Navigation.clsPosition
            Get
                Return _BottomLeftPosition
            End Get
            Set(ByVal value As Navigation.clsPosition)
                _BottomLeftPosition = value
            End Set
        End Property

        Private Shared _TopRightPoint As MapItems.clsMapPoint
        Public Shared Property TopRightPoint() As MapItems.clsMapPoint
            Get
                Return _TopRightPoint
            End Get
            Set(ByVal value As MapItems.clsMapPoint)
                _TopRightPoint = value
            End Set
        End Property

        Private Shared _TopRightPosition As Navigation.clsPosition
        Public Shared Property TopRightPosition() As Navigation.clsPosition
            Get
                Return _TopRightPosition
            End Get
            Set(ByVal value As Navigation.clsPosition)
                _TopRightPosition = value
            End Set
        End Property

        ''' <summary>
        ''' The three load flags start False and the auto-route flag below starts True; they keep
        ''' whatever was last assigned for the life of the process.
        ''' </summary>
        Private Shared _LoadAll As Boolean = False
        Public Shared Property LoadAll() As Boolean
            Get
                Return _LoadAll
            End Get
            Set(ByVal value As Boolean)
                _LoadAll = value
            End Set
        End Property

        Private Shared _LoadAllApts As Boolean = False
        Public Shared Property LoadAllApts() As Boolean
            Get
                Return _LoadAllApts
            End Get
            Set(ByVal value As Boolean)
                _LoadAllApts = value
            End Set
        End Property

        Private Shared _LoadAllAirWays As Boolean = False
        Public Shared Property LoadAllAirWays() As Boolean
            Get
                Return _LoadAllAirWays
            End Get
            Set(ByVal value As Boolean)
                _LoadAllAirWays = value
            End Set
        End Property

        Private Shared _EnableAutoRoute As Boolean = True
        Public Shared Property EnableAutoRoute() As Boolean
            Get
                Return _EnableAutoRoute
            End Get
            Set(ByVal value As Boolean)
                _EnableAutoRoute = value
            End Set
        End Property

#Region "Defaults"

        Private Shared ReadOnly _DefaultCDR2Closed As Boolean = True
        Public Shared ReadOnly Property DefaultCDR2Closed() As Boolean
            Get
                Return _DefaultCDR2Closed
            End Get
        End Property

        'Maximaler Abstand von Abflug/Ankunftsflughafen zum Luftstraßenpunkt
        Private Shared ReadOnly _DefaultMaxDepDestAirwayDist As Integer = 200
        Public Shared ReadOnly Property DefaultMaxDepDestAirwayDist() As Integer
            Get
                Return _DefaultMaxDepDestAirwayDist
            End Get
        End Property

        ''' <summary>
        ''' Distance, Time/Speed (Flugzeiten ...)
        ''' </summary>
        Private Shared ReadOnly _DefaultDistCalcMethod As CalcMethod = CalcMethod.Distance
        Public Shared ReadOnly Property DefaultDistCalcMethod() As CalcMethod
            Get
                Return _DefaultDistCalcMethod
            End Get
        End Property

        'Puffer wird verwendet für die Ermittlung von Punkten die unterhalb und oberhalb der Gc-route liegen.
        'Es können nur Punkte innerhalb der DefaultGCRouteDistanceBuffer verwendet werden
        'Angabe in nm
        Private Shared ReadOnly _DefaultGCRouteDistanceBuffer As Integer = 200
        Public Shared ReadOnly Property DefaultGCRouteDistanceBuffer() As Integer
            Get
                Return _DefaultGCRouteDistanceBuffer
            End Get
        End Property

        'Angabe in Grad
        Private Shared ReadOnly _DefaultGCRouteCourseBuffer As Double = 80
        Public Shared ReadOnly Property DefaultGCRouteCourseBuffer() As Double
            Get
                Return _DefaultGCRouteCourseBuffer
            End Get
        End Property

        Private Shared ReadOnly _DefaultMaxSRSCourseDiff As Integer = 50
        Public Shared ReadOnly Property DefaultMaxSRSCourseDiff() As Integer
            Get
                Return _DefaultMaxSRSCourseDiff
            End Get
        End Property

        Private Shared ReadOnly _DefaultMaxSRSDistanceDiff As Integer = 50
        Public Shared ReadOnly Property DefaultMaxSRSDistanceDiff() As Integer
            Get
                Return _DefaultMaxSRSDistanceDiff
            End Get
        End Property

        ''' <summary>
        ''' Wie viel mal (%) darf die Route gegenüber der Gcroute länger sein?
        ''' </summary>
        Private Shared ReadOnly _DefaultAutorouteMaxRouteDistFactor As Integer = 30
        Public Shared ReadOnly Property DefaultAutorouteMaxRouteDistFactor() As Integer
            Get
                Return _DefaultAutorouteMaxRouteDistFactor
            End Get
        End Property

        Private Shared ReadOnly _DefaultAutorouteMaxCourseDiff As Integer = 70
        Public Shared ReadOnly Property DefaultAutorouteMaxCourseDiff() As Integer
            Get
                Return _DefaultAutorouteMaxCourseDiff
            End Get
        End Property

        Private Shared ReadOnly _DefaultAutorouteArrDist As Integer = 100
        Public Shared ReadOnly Property DefaultAutorouteArrDist() As Integer
            Get
                Return _DefaultAutorouteArrDist
            End Get
        End Property

        Private Shared ReadOnly _DefaultAutorouteStarArrDist As Integer = 25
        Public Shared ReadOnly Property DefaultAutorouteStarArrDist() As Integer
            Get
                Return _DefaultAutorouteStarArrDist
            End Get
        End Property

        Private Shared ReadOnly _DefaultLoadNAT As Boolean = True
        Public Shared ReadOnly Property DefaultLoadNAT() As Boolean
            Get
                Return _DefaultLoadNAT
            End Get
        End Property

        Private Shared ReadOnly _DefaultAutorouteUseLowerAwysNearDest As Boolean = True
        Public Shared ReadOnly Property DefaultAutorouteUseLowerAwysNearDest() As Boolean
            Get
                Return _DefaultAutorouteUseLowerAwysNearDest
            End Get
        End Property

        Private Shared ReadOnly _DefaultDrawErops60 As Boolean = True
        Public Shared ReadOnly Property DefaultDrawErops60() As Boolean
            Get
                Return _DefaultDrawErops60
            End Get
        End Property

        Private Shared ReadOnly _DefaultDrawErops120 As Boolean = True
        Public Shared ReadOnly Property DefaultDrawErops120() As Boolean
            Get
                Return _DefaultDrawErops120
            End Get
        End Property

        ''' <summary>
        ''' ReadOnly only stops the dictionary itself from being replaced; its entries can still be
        ''' added, changed or removed by any caller, and every caller shares them.
        ''' </summary>
        Private Shared ReadOnly _DefaultSettings As New Dictionary(Of String, Object)
        Public Shared ReadOnly Property DefaultSettings() As Dictionary(Of String, Object)
            Get
                Return _DefaultSettings
            End Get
        End Property

#End Region

#End Region

        Public Shared Function GetSpeedKmt(ByVal Speed As Integer) As Integer
            Try
                ' Divides by 1.852 and rounds, e.g. 926 gives 500.0, which is then converted to
                ' Integer 500; Math.Round uses banker's rounding on exact halves.
                GetSpeedKmt = Math.Round((Speed / 1.852), 0)
            Catch ex As Exception
                ' Rewraps any failure, such as an overflow when the Double is converted back to
                ' Integer, as a new Exception whose message is the full original text; the
                ' original is not kept as an inner exception.
                Throw New Exception(ex.ToString)
            End Try
        End Function

        Public Shared Function GetSpeedKnots(ByVal Speed As Integer) As Integer
            Try
                ' Multiplies by 1.852, the inverse of GetSpeedKmt, e.g. 500 gives 926.0, which
                ' becomes 926.
                GetSpeedKnots = Math.Round((1.852 * Speed), 0)
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
        End Function

        Public Shared Function GetAltitudeMeters(ByVal FL As Integer) As Integer
            Try
                ' FL times 100 gives feet and times 0.3048 gives metres, computed in Double so no
                ' Integer overflow; the rounded metres are then divided by ten, e.g. FL 350 gives
                ' 10668 then 1066.8, which Integer conversion rounds to 1067.
                GetAltitudeMeters = Math.Round((0.3048 * FL * 100), 0) / 10
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
        End Function

        Public Shared Function GetFL(ByVal AltitudeMeters As Integer) As Integer
            Try
                ' Example: 1067 / 0.3048 / 10 = 350.07, rounded to 350, so
                ' this reverses GetAltitudeMeters.
                GetFL = Math.Round(AltitudeMeters / 0.3048 / 10, 0)
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
        End Function

        Public Shared Sub SetSTDDate(ByVal STDDate As Date)
            Try
                ' Stores the date in shared StartData, so it affects every later user of that
                ' value.
                StartData.STDDate = STDDate
            Catch ex As Exception
                ' Unlike the conversion helpers, keeps the original exception as the inner
                ' exception.
                Throw New Exception("PPSData - clsSQLData", ex)
            End Try
        End Sub

#Region "Distance Helper"

        ''' <summary>
        ''' Keeps list in ascending order of distance, provided it was already sorted, by inserting
        ''' each new pair in front of the first entry with a strictly greater distance.
        ''' </summary>
        Public Shared Sub AddToSortList(ByVal mapItem As MapItems.clsMapItem, ByVal distance As Double, ByRef list As List(Of KeyValuePair(Of MapItems.clsMapItem, Double)))
            Try
                ' A Nothing list or item is silently ignored rather than raising an error.
                If list Is Nothing OrElse mapItem Is Nothing Then Exit Sub

                Dim insertIndex As Integer = 0
                Dim newItem As New KeyValuePair(Of MapItems.clsMapItem, Double)(mapItem, distance)

                ' Linear scan. If no entry is greater, the For loop leaves insertIndex at
                ' list.Count, so the item is appended; an empty list gives index 0. Equal
                ' distances stay in arrival order, e.g. inserting 20 into [10, 20, 20, 30] stops
                ' at index 3 and puts the new 20 after the existing ones.
                For insertIndex = 0 To list.Count - 1
                    If list(insertIndex).Value > newItem.Value Then Exit For
                Next

                list.Insert(insertIndex, newItem)
            Catch ex As Exception
                Throw New Exception("clsMap - AddToSortDictionary", ex)
            End Try
        End Sub

        ''' <summary>
        ''' Same ordered insertion as the map-item overload, but for IPoint entries.
        ''' </summary>
        Public Shared Sub AddToSortList(ByVal point As Interfaces.IPoint, ByVal distance As Double, ByRef list As List(Of KeyValuePair(Of Interfaces.IPoint, Double)))
            Try
                If list Is Nothing OrElse point Is Nothing Then Exit Sub

                Dim insertIndex As Integer = 0
                Dim newItem As New KeyValuePair(Of Interfaces.IPoint, Double)(point, distance)

                For insertIndex = 0 To list.Count - 1
                    If list(insertIndex).Value > newItem.Value Then Exit For
                Next

                list.Insert(insertIndex, newItem)
            Catch ex As Exception
                Throw New Exception("clsMap - AddToSortDictionary", ex)
            End Try
        End Sub

        Public Shared Function ListContainsMapItem(ByVal list As List(Of MapItems.clsMapItem), ByVal mapItem As MapItems.clsMapItem) As Boolean
            ' A Nothing or empty list and a Nothing item all give False.
            If list Is Nothing OrElse list.Any = False OrElse mapItem Is Nothing Then Return False

            For Each item In list
                ' Match is decided by clsMapItem.Equals, not by reference or by position.
                If item.Equals(mapItem) Then Return True
            Next

            Return False
        End Function

        ''' <summary>
        ''' Matches map items against a point that is not itself a map item, using both identifier
        ''' and position.
        ''' </summary>
        Public Shared Function ListContainsPoint(ByVal list As List(Of MapItems.clsMapItem), ByVal point As Interfaces.IPoint) As Boolean
            If list Is Nothing OrElse list.Any = False OrElse point Is Nothing Then Return False

            For Each item In list
                If CompareMapItemWithPoint(item, point) Then Return True
            Next

            Return False
        End Function

        Public Shared Function CompareMapItemWithPoint(ByVal mapItem As MapItems.clsMapItem, ByVal point As Interfaces.IPoint) As Boolean
            If mapItem Is Nothing OrElse point Is Nothing Then Return False

            ' Both the identifier and the position must match; the same identifier at a different
            ' position counts as a different point.
            If (mapItem.Id.Equals(point.Identifier) AndAlso ComparePositions(mapItem.Position, point.Position)) Then Return True

            Return False
        End Function

        Public Shared Function ComparePositions(ByVal position As Utility.ASGeometry.Coordinates.ISphericalCoordinate, ByVal otherPosition As Utility.ASGeometry.Coordinates.ISphericalCoordinate) As Boolean
            ' Returning Nothing from a Boolean function yields False, so a missing position never
            ' compares equal, not even to another missing one.
            If position Is Nothing OrElse otherPosition Is Nothing Then Return Nothing

            ' Both sides are rebuilt from latitude and longitude only, so equality follows
            ' clsPosition.Equals and ignores any other data in the source coordinate types.
            Dim pos As New Navigation.clsPosition(position.Latitude, position.Longitude)
            Dim otherPos As New Navigation.clsPosition(otherPosition.Latitude, otherPosition.Longitude)

            Return pos.Equals(otherPos)
        End Function

        ''' <summary>
        ''' Overload for a clsPosition on the left; only the right side is converted, and the left
        ''' instance is compared as it is.
        ''' </summary>
        Public Shared Function ComparePositions(ByVal position As Navigation.clsPosition, ByVal otherPosition As Utility.ASGeometry.Coordinates.ISphericalCoordinate) As Boolean
            If position Is Nothing OrElse otherPosition Is Nothing Then Return Nothing

            Dim otherPos As New Navigation.clsPosition(otherPosition.Latitude, otherPosition.Longitude)

            Return position.Equals(otherPos)
        End Function

        ''' <summary>
        ''' Mirror of the previous overload, with the clsPosition on the right; a Nothing argument
        ''' again gives False.
        ''' </summary>
        Public Shared Function ComparePositions(ByVal position As Utility.ASGeometry.Coordinates.ISphericalCoordinate, ByVal otherPosition As Navigation.clsPosition) As Boolean
            If position Is Nothing OrElse otherPosition Is Nothing Then Return Nothing

            Dim pos As New Navigation.clsPosition(position.Latitude, position.Longitude)
            Return pos.Equals(otherPosition)
        End Function

#End Region

    End Class

End Namespace
