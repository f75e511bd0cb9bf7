Imports SelnoTix.NavigationDatabase.Entity
Imports SelnoTix.NavigationDatabase.Interfaces
Imports SelnoTix.Legacy.Navigation
Imports SelnoTix.Legacy.NavItems
Imports SelnoTix.Legacy.MapItems
Imports SelnoTix.Utility.ASGeometry.Coordinates
Imports SelnoTix.NavigationDatabase
Imports System.Data.SqlClient
Imports SelnoTix.Utility

Partial Public Class clsMap
    Implements IDisposable

    Public Delegate Sub Map_ActionEventHandler(ByVal Action As String)
    Public Delegate Sub Map_ChangeFLEventHandler(ByVal FL As Integer, ByVal IncludeInATCFPL As Boolean, ByVal UpdateMap As Boolean, ByVal ClearAwyList As Boolean)
    Public Delegate Sub Map_ClickedEventHandler(ByVal Pos As clsPosition, ByVal e As MouseEventArgs)
    Public Delegate Sub Map_DragDropEventHandler(ByVal Pos As clsPosition)
    Public Delegate Sub Map_MouseMoveEventHandler(ByVal Pos As clsMapPoint)
    Public Delegate Sub Map_MouseZoomEndEventHandler(ByVal Pos As clsPosition)
    Public Delegate Sub Map_MouseZoomStartEventHandler(ByVal Pos As clsPosition, ByVal e As MouseEventArgs)
    Public Delegate Sub Map_PositionMoveEventHandler(ByVal Pos As clsMapPoint)
    Public Delegate Sub Map_RefreshedEventHandler()
    Public Delegate Sub Map_RouteObjectAddedEventHandler(ByVal Item As clsMapItem)
    Public Delegate Sub Map_UpdatingEventHandler(ByVal Value As Long, ByVal Initialize As Boolean)

#Region "Shape"

    ''' <summary>
    ''' A list of points drawn in the order they were added, either as an outline or, if Fill is
    ''' set, as a filled shape.
    ''' </summary>
    Public Class Shape

#Region "Properties"
        Private _Fill As Boolean = False
        Private _Points As New List(Of Point)
#End Region

#Region "   Accessors"

        ReadOnly Property Fill As Boolean
            Get
                Return Me._Fill
            End Get
        End Property

        ReadOnly Property Points As Point()
            Get
                ' Returns a copy, so changing the array does not change the shape; use AddPoint
                ' instead.
                Return Me._Points.ToArray
            End Get
        End Property

#End Region

#Region "   Constructors"
        Public Sub New()

        End Sub
        ''' <summary>
        ''' Een lijn wordt getekend: vanaf het begin punt tot het laatste punt.
        ''' </summary>
        Public Sub New(ByVal Fill As Boolean)
            Me.New()
            Me._Fill = Fill
        End Sub
        Public Sub New(ByVal Pt1 As Point, ByVal Pt2 As Point)
            Me.New(False, Pt1, Pt2)
        End Sub
        Public Sub New(ByVal Pt1 As Point, ByVal Pt2 As Point, ByVal Pt3 As Point)
            Me.New(False, Pt1, Pt2, Pt3)
        End Sub
        Public Sub New(ByVal Fill As Boolean, ByVal Pt1 As Point, ByVal Pt2 As Point)
            Me.New()
            Me._Fill = Fill
            Me.AddPoint(Pt1)
            Me.AddPoint(Pt2)
        End Sub
        Public Sub New(ByVal Fill As Boolean, ByVal Pt1 As Point, ByVal Pt2 As Point, ByVal Pt3 As Point)
            Me.New()
            Me._Fill = Fill
            Me.AddPoint(Pt1)
            Me.AddPoint(Pt2)
            Me.AddPoint(Pt3)
        End Sub
#End Region

        Public Sub AddPoint(ByVal Pt As Point)
            Try
                Me._Points.Add(Pt)
            Catch ex As Exception
                Throw New Exception("Map - Shape", ex)
            End Try
        End Sub

    End Class
#End Region

#Region "clsMNPSStar"
    ''' <summary>
    ''' Een hulp class om een monps ster te kunnen weergeven.
    ''' </summary>
    Private Class clsMNPSStar
#Region "Properties"
        Private _Points(7) As Point
        Private _Color As Color = Color.Blue
        Private _SizeInPixels As Integer
#End Region

#Region "   Accessors"

        ''' <summary>
        ''' Returns the array itself, not a copy, which is how the constructor fills it; a caller
        ''' writing into it changes the star.
        ''' </summary>
        ReadOnly Property Points() As Point()
            Get
                Return Me._Points
            End Get
        End Property

        ReadOnly Property Color() As Color
            Get
                Return Me._Color
            End Get
        End Property

#End Region

        Public Sub New(ByVal Center As clsMapPoint, ByVal Size As MapItemSize)
            ' A size not listed here leaves the size at 0, so all eight points fall on the centre.
            Select Case Size
                Case MapItemSize.Small
                    Me._SizeInPixels = 4
                Case MapItemSize.Normal
                    Me._SizeInPixels = 8
                Case MapItemSize.Big
                    Me._SizeInPixels = 15
            End Select
            ' Points 0, 2, 4 and 6 are the outer tips, half the size plus a sixth from the centre;
            ' points 1, 3, 5 and 7 are inner corners a sixth off on both axes. For Normal (8 px)
            ' the tips sit about 5.33 px out and the corners about 1.33 px, rounded to whole
            ' pixels when each Point is built.
            Me.Points(0) = New Point(Center.x, Center.y - (Me._SizeInPixels / 2) - (Me._SizeInPixels / 6))
            Me.Points(1) = New Point(Center.x + (Me._SizeInPixels / 6), Center.y - (Me._SizeInPixels / 6))
            Me.Points(2) = New Point(Center.x + (Me._SizeInPixels / 2) + (Me._SizeInPixels / 6), Center.y)
            Me.Points(3) = New Point(Center.x + (Me._SizeInPixels / 6), Center.y + (Me._SizeInPixels / 6))
            Me.Points(4) = New Point(Center.x, Center.y + (Me._SizeInPixels / 2) + (Me._SizeInPixels / 6))
            Me.Points(5) = New Point(Center.x - (Me._SizeInPixels / 6), Center.y + (Me._SizeInPixels / 6))
            Me.Points(6) = New Point(Center.x - (Me._SizeInPixels / 2) - (Me._SizeInPixels / 6), Center.y)
            Me.Points(7) = New Point(Center.x - (Me._SizeInPixels / 6), Center.y - (Me._SizeInPixels / 6))
        End Sub
        ''' <summary>
        ''' The colour is set after the other constructor has run, so it replaces the default of
        ''' blue.
        ''' </summary>
        Public Sub New(ByVal Color As Color, ByVal Center As clsMapPoint, ByVal Size As MapItemSize)
            Me.New(Center, Size)
            Me._Color = Color
        End Sub
    End Class
#End Region

End Class

''' <summary>
''' Class containing extension methods for the AirwaySegment class
''' </summary>
Public Module AirwayExtensionMethods

    ''' <summary>
    ''' Checks whether the <see cref="clsAirWaySegment"/> matches the given <see cref="IPoint"/> object with respect to its <see cref="clsAirWaySegment.PtId">identifier</see> and <see cref="clsAirWaySegment.Position"/>.
    ''' </summary>
    ''' <param name="airwaySegment">The <see cref="clsAirWaySegment"/> to check.</param>
    ''' <param name="point">The <see cref="IPoint"/> with which to check against.</param>
    ''' <returns><c>True</c> if the identifiers and positions are equal, <c>false</c> otherwise.</returns>
    <System.Runtime.CompilerServices.Extension()>
    Public Function MatchesPoint(airwaySegment As clsAirWaySegment, point As IPoint) As Boolean

        ' Both the identifier and the position must match, so an empty identifier never matches.
        If airwaySegment Is Nothing OrElse point Is Nothing OrElse String.IsNullOrEmpty(point.Identifier) Then
            Return False
        End If

        If String.IsNullOrEmpty(airwaySegment.PtId) OrElse airwaySegment.Position Is Nothing OrElse point.Position Is Nothing Then
            Return False
        End If

        ' The position from the IPoint is converted to a clsPosition so that equality follows
        ' clsPosition.Equals rather than comparing references.
        If airwaySegment.PtId = point.Identifier AndAlso airwaySegment.Position.Equals(New clsPosition(point.Position.Latitude, point.Position.Longitude)) Then
            Return True
        End If

        Return False

    End Function

End Module

''' <summary>
''' Class containing extension methods for the ISphericalCoordinate interface and clsPosition Class.
''' Provides value based comparing of positions instead of reference comparing or exact property comaparing.
''' </summary>
Public Module NavExtensionMethods

    ''' <summary>
    ''' Compares the position with another position.
    ''' </summary>
    ''' <param name="position">The position to compare.</param>
    ''' <param name="otherPosition">The position to compare to.</param>
    ''' <returns>
    ''' <c>True</c> if they are considdered equal, <c>False</c> otherwise.
    ''' </returns>
    <System.Runtime.CompilerServices.Extension()>
    Public Function CompareTo(position As ISphericalCoordinate, otherPosition As ISphericalCoordinate) As Boolean

        ' If either side is Nothing the result is False, so two Nothing positions do not count as
        ' equal.
        If position Is Nothing OrElse otherPosition Is Nothing Then
            Return False
        End If

        ' Both sides are converted to clsPosition, so any ISphericalCoordinate implementation is
        ' compared by latitude and longitude only.
        Dim pos As New clsPosition(position.Latitude, position.Longitude)
        Dim otherPos As New clsPosition(otherPosition.Latitude, otherPosition.Longitude)

        Return pos.Equals(otherPos)

    End Function

    ''' <summary>
    ''' Compares the position with another position.
    ''' </summary>
    ''' <param name="position">The position to compare.</param>
    ''' <param name="otherPosition">The position to compare to.</param>
    ''' <returns>
    ''' <c>True</c> if they are considdered equal, <c>False</c> otherwise.
    ''' </returns>
    ''' <see cref="clsPosition.Equals(clsPosition)"/>
    <System.Runtime.CompilerServices.Extension()>
    Public Function CompareTo(position As clsPosition, otherPosition As ISphericalCoordinate) As Boolean

        If position Is Nothing OrElse otherPosition Is Nothing Then
            Return False
        End If

        Dim otherPos As New clsPosition(otherPosition.Latitude, otherPosition.Longitude)

        Return position.Equals(otherPos)

    End Function

    ''' <summary>
    ''' Compares the position with another position.
    ''' </summary>
    ''' <param name="position">The position to compare.</param>
    ''' <param name="otherPosition">The position to compare to.</param>
    ''' <returns>
    ''' <c>True</c> if they are considdered equal, <c>False</c> otherwise.
    ''' </returns>
    ''' <see cref="clsPosition.Equals(clsPosition)"/>
    <System.Runtime.CompilerServices.Extension()>
    Public Function CompareTo(position As ISphericalCoordinate, otherPosition As clsPosition) As Boolean

        If position Is Nothing OrElse otherPosition Is Nothing Then
            Return False
        End If

        Dim pos As New clsPosition(position.Latitude, position.Longitude)

        Return pos.Equals(otherPosition)

    End Function

End Module

''' <summary>
''' Class containing extension methods for the SRS class.
''' These methods were moved outside of the class for modularity and to keep the map project independent from this library.
''' </summary>
Public Module SRSExtensionMethods

    ''' <summary>
    ''' This function calculates the total distance of an SRS
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Sub CalculateDist(srsData As clsSRSData)
        Dim totaldist As Double
        Dim m_data As clsSRSData.clsSRSPoint

        ' With fewer than two points, Distance is left at its previous value instead of being set
        ' to 0.
        If srsData Is Nothing OrElse srsData.SRSPoints Is Nothing OrElse srsData.SRSPoints.Count <= 1 Then
            Exit Sub
        End If

        Try
            Dim totDist As Double
            m_data = Nothing

            For Each itm In srsData.SRSPoints
                ' Missing points and points without a position are skipped, and the next valid
                ' point joins the last valid one. For A, B, C where B has no position, the total
                ' is the distance from A to C. If only one point is valid, Distance becomes 0.
                If itm Is Nothing OrElse itm.Position Is Nothing Then Continue For
                If m_data IsNot Nothing AndAlso m_data.Position IsNot Nothing Then
                    totaldist = m_data.Position.GCDistanceTo(itm.Position)
                    totDist += totaldist
                End If

                m_data = itm
            Next
            ' Distance is assigned only after the loop finishes, so an exception leaves the old
            ' value in place.
            srsData.Distance = totDist
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Checks whether the SRSData object contains the given point identifier.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function ContainsPoint(SRSData As clsSRSData, PointId As String) As Boolean

        If SRSData Is Nothing OrElse SRSData.SRSPoints Is Nothing OrElse Not SRSData.SRSPoints.Any Then
            Return False
        End If

        If String.IsNullOrEmpty(PointId) Then
            Return False
        End If

        For Each SRSPoint As clsSRSData.clsSRSPoint In SRSData.SRSPoints
            ' A point matches only if its ID equals PointId exactly; an empty PointId always
            ' returns False.
            If SRSPoint.ID = PointId Then
                Return True
            End If
        Next

        Return False

    End Function

End Module

''' <summary>
''' Times one map process and turns the elapsed time into a message that ToString returns.
''' </summary>
Public Class MapProcess
#Region "Properties"
    Private _Start As DateTime
    Private t As TimeSpan
    ''' <summary>
    ''' ToString returns an empty string until Start(Text) or Stop sets this text.
    ''' </summary>
    Private _Text As String = ""
#End Region

#Region "   Accessors"

    Public Overrides Function ToString() As String
        Return Me._Text
    End Function

#End Region

#Region "   Constructors"

    Public Sub New()
    End Sub

    Public Sub New(ByVal Start As DateTime)
        Me.New()
        Me._Start = Start
    End Sub

#End Region

    Public Sub Start()
        Me._Start = DateTime.Now
    End Sub
    Public Sub Start(ByVal Text As String)
        Me.Start()
        Me._Text = Text
    End Sub
    ''' <summary>
    ''' The elapsed time is measured from the last Start or from the start time passed to the
    ''' constructor. If neither was given, it is measured from DateTime.MinValue.
    ''' </summary>
    Public Sub [Stop](ByVal Text As String)
        Me.t = DateTime.Now.Subtract(Me._Start)
        ' Anything over one second is shown in seconds to two decimals, so 1534 ms gives "1.53
        ' seconds". Exactly 1000 ms is still reported as "1000 milliseconds".
        If Me.t.TotalMilliseconds > 1000 Then
            ' The text passed to Start is replaced, not kept.
            Me._Text = Text + " The process took " + System.Math.Round(Me.t.TotalMilliseconds / 1000, 2).ToString + " seconds"
        Else
            Me._Text = Text + " The process took " + System.Math.Round(Me.t.TotalMilliseconds, 0).ToString + " milliseconds"
        End If
    End Sub

End Class
