Imports SelnoTix.Legacy.Navigation
Imports SelnoTix.NavigationDatabase.Interfaces

''' <summary>
''' One leg of a Fastrouting route as this library keeps it: from StartId at StartPos to SlutId
''' ("slut": end) at SlutPos, along an airway or direct, with its distance and levels.
''' </summary>
Public Class clsAutoRouteSegment
    Private m_Id As String
    ''' <summary>The key of the leg: as set, else "start-end" by point id.</summary>
    Public Property Id As String
        Get
            If m_Id Is Nothing Then Return StartId & "-" & SlutId
            Return m_Id
        End Get
        Set(ByVal value As String)
            m_Id = value
        End Set
    End Property
    Public Property StartId As String
    Public Property SlutId As String
    Public Property StartFIR As String
    Public Property EndFIR As String
    Public Property StartPos As clsPosition
    Public Property SlutPos As clsPosition
    Public Property FromIdInt As Integer
    Public Property ToIdInt As Integer
    Public Property Airway As String = ""
    Public Property Dist As Double
    Public Property Course As Double
    Public Property DistanceToDest As Double
    Public Property DistanceToSegment As Double
    ' The leg kinds and calculation methods of SelnoTix.Legacy.AutorouteClasses, which 058 converts to and from.
    Public Property Type As SelnoTix.Legacy.AutorouteClasses.ASType
    Public Property CalcMethod As SelnoTix.Legacy.AutorouteClasses.AutorouteCalcMethod
    Public Property Flightlevel As Integer
    Public Property ATCFlightlevel As Integer
    Public Property MinFL As Integer
    Public Property MaxFL As Integer
    Public Property HasAwyConnection As Boolean
    Public Property IsArrivalRoute As Boolean
    Public Property CruiseTables As List(Of String)
    ''' <summary>The legs that end the route after this one, when it joins an arrival route.</summary>
    Public Property RouteEnding As List(Of clsAutoRouteSegment)

    Public Overrides Function ToString() As String
        Return StartId & "-" & SlutId
    End Function
End Class

''' <summary>A point the route may leave the departure airport by.</summary>
Public Class AutorouteDeparturePoint
    Public Property Point As IPoint

    Public Sub New(ByVal Point As IPoint)
        Me.Point = Point
    End Sub
End Class

''' <summary>Where an auto-route starts (a nav point, airport or user waypoint).</summary>
Public Class AutorouteStartItem
    Public Property Point As IPoint
    Public Property Type As AutorouteItemType

    Public Sub New(ByVal Point As IPoint)
        Me.Point = Point
    End Sub

    Public ReadOnly Property Identifier As String
        Get
            Return Point.Identifier
        End Get
    End Property

    Public ReadOnly Property FIR As String
        Get
            Return Point.FIR
        End Get
    End Property

    Public ReadOnly Property Name As String
        Get
            Return Point.Name
        End Get
    End Property

    Public ReadOnly Property PointId As Integer
        Get
            Return Point.PointId
        End Get
    End Property

    Public ReadOnly Property Position As clsPosition
        Get
            If Point Is Nothing OrElse Point.Position Is Nothing Then Return Nothing
            Return New clsPosition(Point.Position.Latitude, Point.Position.Longitude)
        End Get
    End Property
End Class

''' <summary>Where an auto-route ends when it does not end at the destination airport.</summary>
Public Class AutorouteEndItem
    Inherits AutorouteStartItem

    Public Sub New(ByVal Point As IPoint)
        MyBase.New(Point)
    End Sub
End Class

''' <summary>A SID or STAR (by airport, procedure and enroute point) the route must not use.</summary>
Public Class AutorouteProcedureIdentifier
    Public Property AirportIdentifier As String
    Public Property ProcedureIdentifier As String
    Public Property EnroutePointIdentifier As String
End Class
