Imports System.Globalization

''' <summary>
''' The items of the FLT sections. Each section line is a semicolon-separated record whose
''' fields follow the order of the properties below; ToFLTLine writes it back the same way.
''' A missing trailing field is empty (0 for numbers); a number that does not parse throws, which
''' ends the section in the reader.
''' </summary>
Friend Module FLTLine
    Friend Function Fields(ByVal Line As String) As String()
        Return Line.Split(";"c)
    End Function

    Friend Function Text(ByVal Parts As String(), ByVal Index As Integer) As String
        If Index < Parts.Length Then Return Parts(Index).Trim()
        Return ""
    End Function

    Friend Function Number(ByVal Parts As String(), ByVal Index As Integer) As Double
        Dim t As String = Text(Parts, Index)
        If t = "" Then Return 0
        Return Double.Parse(t, NumberStyles.Float, CultureInfo.InvariantCulture)
    End Function

    Friend Function Join(ParamArray Values As Object()) As String
        Return String.Join(";", Values.Select(Function(v) Convert.ToString(v, CultureInfo.InvariantCulture)))
    End Function
End Module

''' <summary>An airport line (ETOPS, standard alternate, adequate, driftdown): ID;IATA;Name;Lat;Lon;Var;Elev;RwyL.</summary>
Public Class PPSFLTAirport
    Public Property Identifier As String
    Public Property IATACode As String
    Public Property Name As String
    Public Property Latitude As Double
    Public Property Longitude As Double
    Public Property Variation As Double
    Public Property Elevation As Double
    Public Property LongestRwyLength As Double

    Public Sub New()
    End Sub

    Public Sub New(ByVal Line As String)
        Dim p = Fields(Line)
        Identifier = Text(p, 0) : IATACode = Text(p, 1) : Name = Text(p, 2)
        Latitude = Number(p, 3) : Longitude = Number(p, 4) : Variation = Number(p, 5)
        Elevation = Number(p, 6) : LongestRwyLength = Number(p, 7)
    End Sub

    Public Function ToFLTLine() As String
        Return Join(Identifier, IATACode, Name, Latitude, Longitude, Variation, Elevation, LongestRwyLength)
    End Function
End Class

''' <summary>An ETOPS circle line: APT;TYPE;DIST;TIME.</summary>
Public Class PPSFLTETOPSCircle
    Public Property AirportICAOCode As String
    Public Property TypeOfCircle As String
    Public Property FlightDistance As String
    Public Property FlightTime As String

    Public Sub New()
    End Sub

    Public Sub New(ByVal Line As String)
        Dim p = Fields(Line)
        AirportICAOCode = Text(p, 0) : TypeOfCircle = Text(p, 1) : FlightDistance = Text(p, 2) : FlightTime = Text(p, 3)
    End Sub
End Class

''' <summary>A standard alternate route line: ICAO;Source;ATC route;FL;Distance (NM).</summary>
Public Class PPSFLTATCRoute
    Public Property ICAOCode As String
    Public Property RouteSource As String
    Public Property ATCRoute As String
    Public Property FlightLevel As String
    Public Property Distance As Double

    Public Sub New()
    End Sub

    Public Sub New(ByVal Line As String)
        Dim p = Fields(Line)
        ICAOCode = Text(p, 0) : RouteSource = Text(p, 1) : ATCRoute = Text(p, 2) : FlightLevel = Text(p, 3) : Distance = Number(p, 4)
    End Sub
End Class

''' <summary>A single-engine good airport line: ICAO;glide range (NM);based on FL;safety margin.</summary>
Public Class PPSFLTSEOpsAirport
    Public Property AirportIcaoCode As String
    Public Property SingleEngineGlideRange As Double
    Public Property BasedOnFlightlevel As Integer
    Public Property SafetyMargin As Double

    Public Sub New()
    End Sub

    Public Sub New(ByVal Line As String)
        Dim p = Fields(Line)
        AirportIcaoCode = Text(p, 0) : SingleEngineGlideRange = Number(p, 1) : BasedOnFlightlevel = CInt(Number(p, 2)) : SafetyMargin = Number(p, 3)
    End Sub

    Public Function ToFLTLine() As String
        Return Join(AirportIcaoCode, SingleEngineGlideRange, BasedOnFlightlevel, SafetyMargin)
    End Function
End Class

''' <summary>A single-engine sequence line: type;entry time;exit time;entry lat;entry lon;exit lat;exit lon (times as yyyy-MM-ddTHH:mm:ss).</summary>
Public Class PPSFLTSEOpsSequence
    Public Property SequenceType As String
    Public Property EntryTime As DateTime
    Public Property ExitTime As DateTime
    Public Property EntryLatitude As Double
    Public Property EntryLongitude As Double
    Public Property ExitLatitude As Double
    Public Property ExitLongitude As Double

    Public Sub New()
    End Sub

    Public Sub New(ByVal Line As String)
        Dim p = Fields(Line)
        SequenceType = Text(p, 0)
        EntryTime = DateTime.Parse(Text(p, 1), CultureInfo.InvariantCulture)
        ExitTime = DateTime.Parse(Text(p, 2), CultureInfo.InvariantCulture)
        EntryLatitude = Number(p, 3) : EntryLongitude = Number(p, 4) : ExitLatitude = Number(p, 5) : ExitLongitude = Number(p, 6)
    End Sub
End Class

''' <summary>One line of the NEXTLEG section, kept as written.</summary>
Public Class PPSFLTNextLeg
    Private ReadOnly pLine As String

    Public Sub New(ByVal Line As String)
        pLine = Line
    End Sub

    Public Function ToFLTLine() As String
        Return pLine
    End Function
End Class

''' <summary>The PPS settings handed on with the flight, by name.</summary>
Public Class PPSFLTSettings
    Inherits Dictionary(Of String, String)
End Class

''' <summary>A point of a route path of the flight.</summary>
Public Class FLTRoutePoint
    Public Property Id As Integer
    Public Property PointType As String
    Public Property CruiseTable As String
    Public Property Identifier As String
    Public Property Latitude As String
    Public Property Longitude As String
    Public Property Name As String
    Public Property FIR As String
    Public Property AirwayIdentifier As String
    Public Property ConnectionType As String
    Public Property Flightlevel As String
    Public Property Course As String
    Public Property Distance As String
    Public Property AccumulatedDistance As String
    Public Property MagneticVariation As String
    Public Property MinFlightlevel As String
    Public Property MaxFlightlevel As String
    Public Property Frequency As String
    Public Property IcaoAreaCode As String
    Public Property IsBorderCrossing As String
    Public Property FlightRules As String
End Class

''' <summary>A point of a SID, STAR or approach of the flight.</summary>
Public Class FLTPoint
    Public Property Identifier As String
    Public Property FIR As String
    Public Property Latitude As String
    Public Property Longitude As String
    Public Property AltitudeType As String
    Public Property Altitude As String
    Public Property Altitude2 As String
    Public Property ProcedureIdentifier As String
End Class

''' <summary>A stay (holding) on the route: its point text, duration and fuel (lb).</summary>
Public Class FLTStayInfo
    Public Property Identifier As String
    Public Property Duration As TimeSpan
    Public Property Fuel As Double
End Class
