Imports SelnoTix.Legacy.Navigation
Imports SelnoTix.NavigationDatabase.Interfaces

''' <summary>
''' One leg of the auto-route network: from one nav point to the next, along an airway, a
''' standard route, a track or direct. Dist is set by a DistanceCalculator.
''' </summary>
Public Class clsAutoRouteSegment
    Public Property FromPoint As IPoint
    Public Property ToPoint As IPoint
    Public Property Dist As Double
    Public Property Type As ASType
    Public Property Airway As String = ""
    Public Property CalcMethod As AutorouteCalcMethod
    Public Property Flightlevel As Integer
    Public Property ATCFlightlevel As Integer
    ''' <summary>True for a leg of an arrival route into the destination.</summary>
    Public Property IsArrivalRoute As Boolean
    ''' <summary>What remains from the end of this leg to the destination, once measured.</summary>
    Public Property DistanceToDest As Double
    Public Property MinFL As Integer
    Public Property MaxFL As Integer
    Public Property HasAwyConnection As Boolean
    Public Property CruiseTables As List(Of String)
    ''' <summary>The leg as a geography line, for airspace tests.</summary>
    Public Property Shape As Microsoft.SqlServer.Types.SqlGeography

    Public Sub New()
    End Sub

    Public Sub New(ByVal FromPoint As IPoint, ByVal ToPoint As IPoint, ByVal CalcMethod As AutorouteCalcMethod, ByVal Flightlevel As Integer, ByVal ATCFlightlevel As Integer, ByVal Type As ASType)
        Me.New(FromPoint, ToPoint, 0, CalcMethod, Flightlevel, ATCFlightlevel, Type)
    End Sub

    Public Sub New(ByVal FromPoint As IPoint, ByVal ToPoint As IPoint, ByVal Dist As Double, ByVal CalcMethod As AutorouteCalcMethod, ByVal Flightlevel As Integer, ByVal ATCFlightlevel As Integer, ByVal Type As ASType)
        Me.FromPoint = FromPoint
        Me.ToPoint = ToPoint
        Me.Dist = Dist
        Me.CalcMethod = CalcMethod
        Me.Flightlevel = Flightlevel
        Me.ATCFlightlevel = ATCFlightlevel
        Me.Type = Type
    End Sub

    ''' <summary>The key of the segment in the network: "from-to" by point identifier.</summary>
    Public ReadOnly Property Id As String
        Get
            Return If(FromPoint Is Nothing, "", FromPoint.Identifier) & "-" & If(ToPoint Is Nothing, "", ToPoint.Identifier)
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return Id
    End Function
End Class

''' <summary>A point the route may leave the departure airport by.</summary>
Public Class AutorouteDeparturePoint
    Public Property Point As IPoint
    ''' <summary>The SID that ends at the point, when the route leaves by one.</summary>
    Public Property SID As SelnoTix.NavigationDatabase.Route.SidStarWrapper

    Public Sub New(ByVal Point As IPoint)
        Me.Point = Point
    End Sub

    ''' <summary>Leaving by the SID (or departure point) that ends at its enroute point.</summary>
    Public Sub New(ByVal SID As SelnoTix.NavigationDatabase.Route.SidStarWrapper)
        Me.New(SID.EnroutePoint)
        Me.SID = SID
    End Sub

    Public ReadOnly Property Position As clsPosition
        Get
            If Point Is Nothing OrElse Point.Position Is Nothing Then Return Nothing
            Return New clsPosition(Point.Position.Latitude, Point.Position.Longitude)
        End Get
    End Property

    Public Overrides Function ToString() As String
        If Point Is Nothing Then Return ""
        Return Point.Identifier
    End Function
End Class

''' <summary>Where an auto-route starts (a nav point, airport or user waypoint).</summary>
Public Class AutorouteStartItem
    Public Property Point As IPoint
    Public Property Type As AutorouteItemType

    Public Sub New(ByVal Point As IPoint)
        Me.Point = Point
        Type = AutorouteItemType.Waypoint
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
