' Wraps one map object, such as an airport, navaid, waypoint, procedure, area, line or overlay
' marker, together with the id, type, colour and position used to show and label it. The typed
' constructors copy those fields out of the source object and keep the source itself in Item. The
' point-like ones chain through a private constructor that sets id, type, position and colour.
' Number and ToString("ALL") read back through Item, so Item must hold the object the constructor
' received. Equals and Clone work on the wrapper fields, and Clone gives the copy the same Item.
Imports SelnoTix.Legacy.NavItems
Imports System.Drawing
Imports SelnoTix.Legacy.Navigation
Imports SelnoTix.Legacy.ASGeometry

'Class clsMapItem
Public Class clsMapItem

#Region " Objectvariables "

    ''' <summary>
    ''' Backing field for MapPoint; its setter also derives Position from it.
    ''' </summary>
    Dim pMappoint As clsMapPoint

    ''' <summary>
    ''' Backing field for Number; a value of 0 counts as unset, see the Number getter.
    ''' </summary>
    Dim pNumber As Integer

#End Region

#Region " Properties "

    Public Property Item As Object
    Public Property Id As String
    Public Property Position As clsPosition
    Public Property Type As MapItemType
    ''' <summary>
    ''' Setting MapPoint also replaces Position with a new clsPosition built from the point's
    ''' latitude and longitude, so later edits to the point's own position do not move this item.
    ''' The value must not be Nothing, because its Position is read. A point with no Position leaves
    ''' the current Position unchanged.
    ''' </summary>
    Public Property MapPoint As clsMapPoint
        Set(value As clsMapPoint)
            pMappoint = value
            If pMappoint.Position IsNot Nothing Then
                Position = New clsPosition(pMappoint.Position.Latitude, pMappoint.Position.Longitude)
            End If
        End Set
        Get
            Return pMappoint
        End Get
    End Property
    Public Property MapId As Integer
    Public Property Color As Color = Drawing.Color.LightGreen
    Public Property RouteColor As Color = Drawing.Color.LightGreen
    Public Property Info As String
    Public Property LabelLines As Integer
    Public Property LabelText As String = ""
    Public Property Name As String

    Public Property Number As Integer
        Set(value As Integer)
            pNumber = value
        End Set
        Get
            ' For an Integer, comparing with Nothing means comparing with 0. An unset or zero
            ' number is therefore looked up from a clsNAVItem in Item and cached. For any other
            ' kind of Item it stays 0.
            If pNumber = Nothing Then
                If TypeOf (Item) Is clsNAVItem Then
                    pNumber = DirectCast(Item, clsNAVItem).Number
                End If
            End If
            Return pNumber
        End Get
    End Property
    Public Property Flightlevel As Integer
    Public Property ATCFlightlevel As Integer
    Public Property Icao As String

    ''' <summary>
    ''' Set only by the navaid and waypoint constructors; there is no setter, so the value is fixed
    ''' at construction.
    ''' </summary>
    Private _HasAwys As Boolean = False
    Public ReadOnly Property HasAwys As Boolean
        Get
            Return _HasAwys
        End Get
    End Property

#End Region

    Public Property ChangeFL As Boolean = False

    Public Property CurrentCruiseTable As String = ""

    Public Property IsTerminal As Boolean

#Region " Constructors "

    Public Sub New()
        '
        ' default constructor
        '
    End Sub

    Public Sub New(ByVal position As clsPosition)
        Call Me.New()
        Me.Position = position
    End Sub

    Public Sub New(ByVal mapPoint As clsMapPoint)
        Call Me.New()
        Me.MapPoint = mapPoint
    End Sub

    ''' <summary>
    ''' Common base for point-like items: each public constructor that has an id and a position
    ''' chains here, either directly or through the overload that adds a name.
    ''' </summary>
    Private Sub New(ByVal id As String, ByVal type As MapItemType, ByVal position As clsPosition, ByVal color As Color)
        Call Me.New()
        Me.Id = id
        Me.Type = type
        Me.Position = position
        Me.Color = color
    End Sub

    Private Sub New(ByVal id As String, ByVal type As MapItemType, ByVal position As clsPosition, ByVal color As Color, ByVal name As String)

        Call Me.New(id, type, position, color)
        Me.Name = name

    End Sub

    Public Sub New(ByVal airport As clsAPT)
        ' Airports get no Icao and never set HasAwys.
        Call Me.New(airport.Id, MapItemType.APT, airport.Position, Colors.APTColor, airport.Name)
        Me.Item = airport

    End Sub

    ''' <summary>A user airport, drawn as an airport.</summary>
    Public Sub New(ByVal userAirport As SelnoTix.Foundation.Legacy.UserAirports.clsUserAptData)
        Call Me.New(userAirport.ID, MapItemType.APT, userAirport.Position, Colors.APTColor, userAirport.Name)
        Me.Item = userAirport
    End Sub

    Public Sub New(ByVal airwayFix As clsAWYFix)

        Call Me.New(airwayFix.ID, MapItemType.AWYFix, airwayFix.Position, Colors.AWYFixColor, airwayFix.Name)

        Me.Icao = airwayFix.Icao

        Me.Item = airwayFix

        ' HasAwys becomes True only when Awy has a Length above 1, so an empty or single-character
        ' value leaves it False. The same test repeats in the navaid and waypoint constructors
        ' below.
        If airwayFix.Awy.Length > 1 Then
            _HasAwys = True
        End If

    End Sub

    Public Sub New(ByVal userDefinedWaypoint As clsUDWP)

        Call Me.New(userDefinedWaypoint.ID, MapItemType.UDWP, userDefinedWaypoint.Position, Colors.UDWPColor, userDefinedWaypoint.Name)

        Me.Icao = userDefinedWaypoint.Icao

        Me.Item = userDefinedWaypoint

        If userDefinedWaypoint.Awy.Length > 1 Then
            _HasAwys = True
        End If

    End Sub

    Public Sub New(ByVal rvsmItem As clsRVSM)

        Call Me.New(rvsmItem.ID, MapItemType.RVSM, rvsmItem.Position, Colors.RVSMColor, rvsmItem.Name)

        Me.Icao = rvsmItem.Icao

        Me.Item = rvsmItem

        If rvsmItem.Awy.Length > 1 Then
            _HasAwys = True
        End If

    End Sub

    Public Sub New(ByVal ndbNavaid As clsNDB)

        Call Me.New(ndbNavaid.ID, MapItemType.NDB, ndbNavaid.Position, Colors.NDBColor, ndbNavaid.Name)

        Me.Icao = ndbNavaid.Icao

        Me.Item = ndbNavaid

        If ndbNavaid.Awy.Length > 1 Then
            _HasAwys = True
        End If

    End Sub

    Public Sub New(ByVal vhfNavaid As clsVOR)

        Call Me.New(vhfNavaid.ID, MapItemType.VOR, vhfNavaid.Position, Colors.VORColor, vhfNavaid.Name)

        Me.Icao = vhfNavaid.Icao

        Me.Item = vhfNavaid

        If vhfNavaid.Awy.Length > 1 Then
            _HasAwys = True
        End If

    End Sub

    Public Sub New(ByVal tacan As clsTACAN)
        Call Me.New(tacan.ID, MapItemType.Tacan, tacan.Position, Colors.TACANColor, tacan.Name)

        Me.Icao = tacan.Icao
        Me.Item = tacan

        If tacan.Awy.Length > 1 Then
            _HasAwys = True
        End If

    End Sub

    Public Sub New(ByVal zoomCross As clsZoomCross)
        ' Overlay markers use a fixed text Id instead of a data id, so all items of one marker
        ' type share that Id and Equals tells them apart only by Position.
        Call Me.New("ZoomCross", MapItemType.ZoomCross, zoomCross.Center, Colors.ZoomCrossColor)
        Me.Item = zoomCross
    End Sub

    Public Sub New(ByVal bullsEye As clsBullsEye)
        Call Me.New("BullsEye", MapItemType.BullsEye, bullsEye.Center, Colors.BullsEyeColor)
        Me.Item = bullsEye
    End Sub

    Public Sub New(ByVal stayItem As clsStayItem)
        Call Me.New("StayItem", MapItemType.STAY, stayItem.Center, Drawing.Color.Black)
        Me.Item = stayItem
    End Sub

    Public Sub New(ByVal routePoint As clsRoutePoint)
        Call Me.New("RoutePoint", MapItemType.RoutePoint, routePoint.Center, Colors.RoutePointColor)
        Me.Item = routePoint
    End Sub

    Public Sub New(ByVal routeLine As clsRouteLine)
        ' A route line is anchored at its EndPosition; the overload below differs only in taking
        ' the colour from the caller.
        Call Me.New("RouteLine", MapItemType.RouteLine, routeLine.EndPosition, Colors.RouteLineAWYColor)
        Me.Item = routeLine
    End Sub

    Public Sub New(ByVal routeLine As clsRouteLine, ByVal color As Color)
        Call Me.New("RouteLine", MapItemType.RouteLine, routeLine.EndPosition, color)
        Me.Item = routeLine
    End Sub

    Public Sub New(ByVal starPoint As clsStarPoint)
        Call Me.New(starPoint.ID, MapItemType.StarPoint, starPoint.Position, Colors.STARColor)
        Me.Item = starPoint
    End Sub

    Public Sub New(ByVal eropsData As clsEropsData)
        Call Me.New(eropsData.Id, MapItemType.EropsCircle, eropsData.Position, Colors.EropsCirclesColor)
        Me.Item = eropsData
    End Sub

    Public Sub New(ByVal sidPoint As clsSidPoint)
        Call Me.New(sidPoint.ID, MapItemType.SidPoint, sidPoint.Position, Colors.SIDColor)
        Me.Item = sidPoint
    End Sub

    Public Sub New(ByVal mnpsPoint As clsMNPSData)
        Call Me.New(mnpsPoint.ID, MapItemType.MNPSPoint, mnpsPoint.Position, Colors.AWYFixColor)
        Me.Icao = mnpsPoint.Icao
        Me.Item = mnpsPoint
    End Sub

    ''' <summary>
    ''' Procedure items do not chain to the private constructor, so Name and Icao stay Nothing; a
    ''' STAR is placed at its first point.
    ''' </summary>
    Public Sub New(ByVal starData As clsStarData)

        Me.Item = starData
        Me.Id = starData.ID
        Me.Type = MapItemType.Star
        Me.Color = Colors.STARColor
        ' If FirstPoint or its Position cannot be read, the exception is swallowed and Position
        ' stays Nothing, so callers must allow for a STAR item without a position.
        Try
            Me.Position = starData.FirstPoint.Position
        Catch ex As Exception

        End Try

    End Sub

    Public Sub New(ByVal sidData As clsSidData)

        Me.Item = sidData
        Me.Id = sidData.ID
        Me.Type = MapItemType.Sid
        Me.Color = Colors.SIDColor
        ' A SID is placed at its last point instead, with the same swallowing of errors.
        Try
            Me.Position = sidData.LastPoint.Position
        Catch ex As Exception

        End Try

    End Sub

    Public Sub New(ByVal srsData As clsSRSData)

        ' Area and shape items set no Position, leaving it Nothing.
        Me.Item = srsData
        Me.Id = srsData.Identifier
        Me.Type = MapItemType.SRS
        Me.Color = Colors.SRSColor

    End Sub

    Public Sub New(ByVal borderShape As clsBorderShape)

        Me.Item = borderShape
        Me.Id = borderShape.ID
        Me.Type = MapItemType.ChartShape
        Me.Color = Colors.ChartColor

    End Sub

    Public Sub New(ByVal firShape As clsFIRShape)

        Me.Item = firShape
        Me.Id = firShape.ID
        Me.Type = MapItemType.FIRShape
        Me.Color = Colors.FIRColor

    End Sub

    Public Sub New(ByVal restrictedArea As clsRestrAreas)

        Me.Item = restrictedArea
        Me.Id = restrictedArea.ID
        Me.Type = MapItemType.RestrArea
        Me.Color = Colors.RestrAreaColor

    End Sub

    Public Sub New(ByVal vulcAshArea As clsVulcAshArea)

        Me.Item = vulcAshArea
        Me.Id = vulcAshArea.UniqueVaZoneName
        Me.Type = MapItemType.VulcAshArea
        Me.Color = Colors.VulcAshAreaColor

    End Sub

    Public Sub New(ByVal noFlyZone As clsNFZData)

        Me.Item = noFlyZone
        Me.Id = noFlyZone.Id
        Me.Type = MapItemType.NFZ
        Me.Color = Colors.NFZColor

    End Sub

    Public Sub New(ByVal gridLine As clsGridLine)

        Me.Item = gridLine
        Me.Id = gridLine.Id
        Me.Type = MapItemType.GridLine
        Me.Color = Colors.GridLineColor

    End Sub

    Public Sub New(ByVal greatCircleLine As clsGreatCircleLine)

        Me.Item = greatCircleLine
        Me.Id = "GreatcircleLine"
        Me.Type = MapItemType.GreatCircleLine
        Me.Color = greatCircleLine.Color

    End Sub

    Public Sub New(ByVal rubberBandLine As clsRubberbandLine)

        Me.Item = rubberBandLine
        Me.Id = "RubberbandLine"
        ' The rubber-band line is typed as a great-circle line, so code that switches on Type
        ' treats both alike and only Id tells them apart.
        Me.Type = MapItemType.GreatCircleLine
        Me.Color = rubberBandLine.Color

    End Sub

    Public Sub New(ByVal airway As clsAirWay)

        ' No colour is set here, so an airway keeps the LightGreen default.
        Me.Item = airway
        Me.Id = airway.Id
        Me.Type = MapItemType.AirWay

    End Sub

#End Region

#Region " Methods, Functions "

    ''' <summary>
    ''' Declared with Overloads rather than Overrides, so it hides Object.ToString only when called
    ''' through a clsMapItem reference; through an Object reference the default type name is
    ''' returned. It formats as "DEFAULT", which leaves out the Info and airway text.
    ''' </summary>
    Public Overloads Function ToString() As String
        Try
            Return ToString("DEFAULT")
        Catch ex As Exception
            Throw New Exception("MapItems - clsMapItems", ex)
        End Try

    End Function

    Public Overloads Function ToString(ByVal Properties As String) As String
        Dim Output As String
        Dim Awys As String = ""
        Dim Type As String = ""
        Try
            Output = ""

            ' Properties is compared case-insensitively. "ONLYID" returns just Id, "ALL" adds Info
            ' and airways, and any other value gives the default text. A Nothing Properties
            ' throws, and the error is wrapped below.
            If Properties.ToUpper = "ONLYID" Then
                Output = Id
                Return Output
            End If
            ' Gives a one-letter type code for navaids and waypoints; airports and all other types
            ' get an empty code.
            Select Case Me.Type
                Case MapItemType.AWYFix
                    Type = "A"
                Case MapItemType.MNPSPoint
                    Type = "O"
                Case MapItemType.NDB
                    Type = "N"
                Case MapItemType.RVSM
                    Type = "R"
                Case MapItemType.Tacan
                    Type = "T"
                Case MapItemType.UDWP
                    Type = "U"
                Case MapItemType.VOR
                    Type = "V"
                Case MapItemType.APT

            End Select

            ' For example, Id "ABC", Icao "XY" and a VOR give "ABC (XY) V - " followed by
            ' Position.ToString. Position must not be Nothing here.
            Output = Me.Id & " (" & Me.Icao & ") " & Type & " - " & Me.Position.ToString

            If Properties.ToUpper = "ALL" Then
                If Me.Info IsNot Nothing Then
                    If Me.Info.Trim <> "" Then Output = Output & " (" & Me.Info & ")"
                End If
                ' Item.awy is late-bound, so the object must expose an awy member that supports
                ' Replace. Slashes become spaces, so "J1/J2" gives " AWYS : J1 J2". UDWP is not in
                ' this list, so a user waypoint's airways are not shown.
                If Me.Type = MapItemType.AWYFix Or Me.Type = MapItemType.VOR Or Me.Type = MapItemType.Tacan Or Me.Type = MapItemType.NDB Or Me.Type = MapItemType.RVSM Or Me.Type = MapItemType.MNPSPoint Then Awys = Me.Item.awy.Replace("/", " ")
                Awys = Awys.Trim
                If Awys <> "" Then Output = Output & " AWYS : " & Awys
            End If

            Return Output
        Catch ex As Exception
            Throw New Exception("MapItems - clsMapItems", ex)
        End Try

    End Function

#End Region

#Region " Overloads Operator (Equals) "

    'Overload Equals operator
    Public Overloads Function Equals(ByVal other As clsMapItem) As Boolean
        'Checks whether this instance is equal to other instance, returns boolean.

        'Check whether the compared object is null.
        If other Is Nothing Then
            Return False
        End If

        'Check whether the compared object references the same data.
        If Me Is other Then
            Return True
        End If

        'Check whether the MapItems properties are equal.
        If Me.Id = other.Id Then
            If other.Position Is Nothing AndAlso Me.Position Is Nothing Then
                Return True
            Else
                If Me.Position Is Nothing AndAlso other.Position IsNot Nothing Then Return False
                If other.Position Is Nothing AndAlso Me.Position IsNot Nothing Then Return False
                If Me.Position.Equals(other.Position) Then Return True
            End If
        End If

        Return False
    End Function

#End Region

#Region " Clone function "

    Public Function Clone() As clsMapItem
        Dim Temp As clsMapItem
        Try
            ' Position is copied into a new clsPosition, so moving the clone does not move the
            ' original, while Item is shared by reference. Position must be set, or the error is
            ' wrapped and rethrown.
            Temp = New clsMapItem(New clsPosition(Me.Position.Latitude, Me.Position.Longitude))
            Temp.Id = Me.Id
            Temp.Type = Me.Type
            Temp.Item = Me.Item
            Temp.Color = Me.Color
            Temp.Info = Me.Info
            Temp.LabelLines = Me.LabelLines
            Temp.Flightlevel = Me.Flightlevel
            Temp.ATCFlightlevel = Me.ATCFlightlevel
            Temp.LabelText = Me.LabelText
            Temp.Name = Me.Name
            Temp.Icao = Me.Icao
            ' Reading Number here may resolve it from Item, so the clone stores the resolved
            ' value. MapPoint, MapId, RouteColor, HasAwys, ChangeFL, CurrentCruiseTable and
            ' IsTerminal are not copied and keep their defaults.
            Temp.Number = Me.Number

            Return Temp
        Catch ex As Exception
            Throw New Exception("MapItems - clsMapItems", ex)
        End Try

    End Function

#End Region

End Class 'clsMapItem
