Imports SelnoTix.NavigationDatabase.Interfaces

''' <summary>
''' A standard route (SRS: a DB or RAD standard route, or an organised track such as a NAT or
''' PACOTS track) through its points, in order. Distance is the great-circle length along the
''' points in NM once CalculateDist has run; UsedDist is what a caller measured for it.
''' </summary>
Public Class clsSRSData

    ''' <summary>One point of the route: its nav point, or only an id and position.</summary>
    Public Class clsSRSPoint
        Private pID As String
        Private pPosition As clsPosition
        Private pFIR As String

        Public Property Number As Integer
        Public Property Point As IPoint

        ''' <summary>The id given, else the nav point's identifier.</summary>
        Public Property ID As String
            Get
                If pID Is Nothing AndAlso Point IsNot Nothing Then Return Point.Identifier
                Return pID
            End Get
            Set(value As String)
                pID = value
            End Set
        End Property

        ''' <summary>The position given, else the nav point's position.</summary>
        Public Property Position As clsPosition
            Get
                If pPosition Is Nothing AndAlso Point IsNot Nothing AndAlso Point.Position IsNot Nothing Then
                    pPosition = New clsPosition(Point.Position.Latitude, Point.Position.Longitude)
                End If
                Return pPosition
            End Get
            Set(value As clsPosition)
                pPosition = value
            End Set
        End Property

        ''' <summary>The FIR given, else the nav point's FIR.</summary>
        Public Property FIR As String
            Get
                If pFIR Is Nothing AndAlso Point IsNot Nothing Then Return Point.FIR
                Return pFIR
            End Get
            Set(value As String)
                pFIR = value
            End Set
        End Property

        Public Sub New()
        End Sub

        Public Sub New(ByVal Number As Integer, ByVal Point As IPoint)
            Me.Number = Number
            Me.Point = Point
        End Sub
    End Class

    Public Property ID As String
    Public Property Identifier As String
    Public Property SRSId As Integer
    Public Property Source As SRSSource
    Public Property Type As String
    Public Property FromFl As Integer
    Public Property ToFl As Integer = 999
    Public Property IsMNPSTrack As Boolean
    Public Property RADAnnex As String
    Public Property Number As Integer
    Public Property SRSRoute As String
    Public Property FIR As String
    Public Property Distance As Double
    Public Property UsedDist As Double
    Public Property SRSPoints As New List(Of clsSRSPoint)

    Public Function FirstPoint() As clsSRSPoint
        Return SRSPoints.FirstOrDefault()
    End Function

    Public Function LastPoint() As clsSRSPoint
        Return SRSPoints.LastOrDefault()
    End Function

    ''' <summary>The id of the first point; "" without points.</summary>
    Public ReadOnly Property FirstPointId As String
        Get
            If SRSPoints.Count = 0 Then Return ""
            Return SRSPoints(0).ID
        End Get
    End Property

    ''' <summary>The id of the last point; "" without points.</summary>
    Public ReadOnly Property LastPointId As String
        Get
            If SRSPoints.Count = 0 Then Return ""
            Return SRSPoints(SRSPoints.Count - 1).ID
        End Get
    End Property

    ''' <summary>The nav database number of the last point; 0 without one.</summary>
    Public ReadOnly Property LastPointIdInt As Integer
        Get
            Dim last = LastPoint()
            If last Is Nothing OrElse last.Point Is Nothing Then Return 0
            Return last.Point.PointId
        End Get
    End Property

    ''' <summary>An SRS with at least two points makes a route leg.</summary>
    Public ReadOnly Property IsValid As Boolean
        Get
            Return SRSPoints.Count > 1
        End Get
    End Property

    Public Function ContainsPoint(ByVal PointId As String) As Boolean
        Return SRSPoints.Any(Function(p) p.ID = PointId)
    End Function

    ''' <summary>Sets Distance to the great-circle length along the points that have a position.</summary>
    Public Sub CalculateDist()
        Dim total As Double = 0
        Dim previous As clsPosition = Nothing
        For Each p In SRSPoints
            If p.Position Is Nothing Then Continue For
            If previous IsNot Nothing Then total += previous.GCDistanceTo(p.Position)
            previous = p.Position
        Next
        Distance = total
    End Sub
    ''' <summary>The box around the points that have a position; empty without them.</summary>
    Public ReadOnly Property BoundingBox As SelnoTix.Utility.ASGeometry.Primitives.ASBoundingBox
        Get
            Dim box As New SelnoTix.Utility.ASGeometry.Primitives.ASBoundingBox()
            For Each p In SRSPoints
                If p.Position IsNot Nothing Then box.IncludePoint(New SelnoTix.Utility.ASGeometry.Coordinates.ASSphereCoord2D(CDbl(p.Position.Latitude), CDbl(p.Position.Longitude)))
            Next
            Return box
        End Get
    End Property

    Public Function BoundingBoxIntersects(ByVal box As SelnoTix.Utility.ASGeometry.Primitives.ASBoundingBox) As Boolean
        Return BoundingBox.Intersects(box)
    End Function

    ''' <summary>True when a leg between two consecutive points with a position crosses the line.</summary>
    Public Function PointsIntersects(ByVal line As SelnoTix.Line) As Boolean
        Dim previous As clsPosition = Nothing
        For Each p In SRSPoints
            If p.Position Is Nothing Then Continue For
            If previous IsNot Nothing AndAlso New SelnoTix.Line(previous, p.Position).Intersects(line) Then Return True
            previous = p.Position
        Next
        Return False
    End Function
End Class
