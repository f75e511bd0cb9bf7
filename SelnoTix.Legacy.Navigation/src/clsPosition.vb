Imports System.Globalization
Imports System.Text.RegularExpressions
Imports SelnoTix.Utility.ASGeometry.Angle
Imports SelnoTix.Utility.ASGeometry.Distance
Imports SelnoTix.Utility.ASGeometry.Primitives

''' <summary>
''' A point on the earth in degrees (latitude north positive, longitude east positive) with an
''' elevation. Distances are great-circle nautical miles, courses true degrees (360 for north),
''' and times minutes. The text formats are the ones the legacy callers write and read back.
''' </summary>
Public Class clsPosition

    Public Enum PositionFormats
        DegMin
        DMS
        ddmmssN
        DecimalDegrees
        Format_Decimal
        eDEC_DEGREE
        positionFormatDEG_MIN
        XXXX_XXX
        ShortReadable
        MinutesAndDecimals
        Aviation
        UserInteface
        DDMM
    End Enum

    Public Enum PositionParts
        Both
        Latitude
        Longitude
    End Enum

    Public Property Latitude As Single
    Public Property Longitude As Single
    Public Property Elevation As Double

    Public Sub New()
    End Sub

    Public Sub New(ByVal Latitude As Double, ByVal Longitude As Double)
        Me.Latitude = Latitude
        Me.Longitude = Longitude
    End Sub

    ''' <summary>
    ''' Latitude and longitude as the user files write them: "N52:30.5" (hemisphere, degrees,
    ''' decimal minutes, optional ":seconds"), the hemisphere also last ("52:30.5N"), or signed
    ''' decimal degrees ("-12.25").
    ''' </summary>
    ''' <summary>
    ''' Degrees, minutes and seconds as a dialog takes them: the latitude's hemisphere as "N" or "S",
    ''' a west longitude as negative degrees.
    ''' </summary>
    Public Sub New(ByVal LatDeg As Integer, ByVal LatMin As Integer, ByVal LatSec As Integer, ByVal LonDeg As Integer, ByVal LonMin As Integer, ByVal LonSec As Integer, ByVal NS As String)
        Me.New(If(NS = "S", -1, 1) * (LatDeg + LatMin / 60 + LatSec / 3600), Math.Sign(LonDeg + 0.5) * (Math.Abs(LonDeg) + LonMin / 60 + LonSec / 3600))
    End Sub

    Public Sub New(ByVal Latitude As String, ByVal Longitude As String)
        Me.New(ReadCoordinate(Latitude, "N", "S"), ReadCoordinate(Longitude, "E", "W"))
    End Sub

    Private Shared Function ReadCoordinate(ByVal Text As String, ByVal Pos As String, ByVal Neg As String) As Double
        Dim t As String = Text.Trim().ToUpperInvariant().Replace(" ", "")
        Dim sign As Double = 1
        If t.StartsWith(Neg) OrElse t.EndsWith(Neg) Then sign = -1
        t = t.Trim(Pos(0), Neg(0))
        Dim parts As String() = t.Split(":"c)
        Dim value As Double = 0
        For i As Integer = 0 To parts.Length - 1
            value += Double.Parse(parts(i), NumberStyles.Float, CultureInfo.InvariantCulture) / Math.Pow(60, i)
        Next
        Return sign * value
    End Function

#Region "Great circle"

    Public Function GCDistanceTo(ByVal Position As clsPosition) As Double
        Return AS2DDistanceCalculator.CalculateDistance(New ASVector2(Latitude, Longitude), New ASVector2(Position.Latitude, Position.Longitude))
    End Function

    Public Function CourseTo(ByVal Position As clsPosition) As Double
        Return AS2DCourseCalculator.CalculateCourse(New ASVector2(Latitude, Longitude), New ASVector2(Position.Latitude, Position.Longitude))
    End Function

    ''' <summary>Minutes of flight to Position at Speed knots.</summary>
    Public Function GCTimeToPos(ByVal Position As clsPosition, ByVal Speed As Double) As Double
        Return GCDistanceTo(Position) / Speed * 60
    End Function

    ''' <summary>Minutes of flight for Distance nautical miles at Speed knots.</summary>
    Public Function TimeDistance(ByVal Distance As Double, ByVal Speed As Double) As Double
        Return Distance / Speed * 60
    End Function

    ''' <summary>The position reached after Distance nautical miles on the great circle that leaves here on Course.</summary>
    Public Function DistanceCourse(ByVal Distance As Double, ByVal Course As Double) As clsPosition
        Dim d As Double = Distance / 60 * Math.PI / 180
        Dim c As Double = Course * Math.PI / 180
        Dim lat1 As Double = Latitude * Math.PI / 180
        Dim lon1 As Double = Longitude * Math.PI / 180
        Dim lat2 As Double = Math.Asin(Math.Sin(lat1) * Math.Cos(d) + Math.Cos(lat1) * Math.Sin(d) * Math.Cos(c))
        Dim lon2 As Double = lon1 + Math.Atan2(Math.Sin(c) * Math.Sin(d) * Math.Cos(lat1), Math.Cos(d) - Math.Sin(lat1) * Math.Sin(lat2))
        Return New clsPosition(lat2 * 180 / Math.PI, NormalizeLongitude(lon2 * 180 / Math.PI))
    End Function

    ''' <summary>Point Index of Count equal steps along the great circle from here to Destination.</summary>
    Public Function FindIntermediateGCPosition(ByVal Destination As clsPosition, ByVal Index As Integer, ByVal Count As Integer) As clsPosition
        Dim f As Double = Index / CDbl(Count)
        Dim lat1 As Double = Latitude * Math.PI / 180, lon1 As Double = Longitude * Math.PI / 180
        Dim lat2 As Double = Destination.Latitude * Math.PI / 180, lon2 As Double = Destination.Longitude * Math.PI / 180
        Dim d As Double = GCDistanceTo(Destination) / 60 * Math.PI / 180
        If d = 0 Then Return New clsPosition(Latitude, Longitude)
        Dim a As Double = Math.Sin((1 - f) * d) / Math.Sin(d)
        Dim b As Double = Math.Sin(f * d) / Math.Sin(d)
        Dim x As Double = a * Math.Cos(lat1) * Math.Cos(lon1) + b * Math.Cos(lat2) * Math.Cos(lon2)
        Dim y As Double = a * Math.Cos(lat1) * Math.Sin(lon1) + b * Math.Cos(lat2) * Math.Sin(lon2)
        Dim z As Double = a * Math.Sin(lat1) + b * Math.Sin(lat2)
        Return New clsPosition(Math.Atan2(z, Math.Sqrt(x * x + y * y)) * 180 / Math.PI, Math.Atan2(y, x) * 180 / Math.PI)
    End Function

    Public Function FindIntermediateGCPositionByDistance(ByVal Destination As clsPosition, ByVal Distance As Double) As clsPosition
        Return DistanceCourse(Distance, CourseTo(Destination))
    End Function

    ''' <summary>True when the course to Position lies from MinCourse to MaxCourse, which may pass north (e.g. 350 to 370 or -10 to 10).</summary>
    Public Function CourseBetweenMinMax(ByVal Position As clsPosition, ByVal MinCourse As Double, ByVal MaxCourse As Double) As Boolean
        Dim c As Double = CourseTo(Position)
        For Each turn As Double In {-360.0, 0.0, 360.0}
            If c + turn >= MinCourse AndAlso c + turn <= MaxCourse Then Return True
        Next
        Return False
    End Function

    Private Shared Function NormalizeLongitude(ByVal Lon As Double) As Double
        While Lon > 180 : Lon -= 360 : End While
        While Lon < -180 : Lon += 360 : End While
        Return Lon
    End Function

#End Region

#Region "Equality"

    Public Overloads Function Equals(ByVal other As clsPosition) As Boolean
        If other Is Nothing Then Return False
        Return Latitude = other.Latitude AndAlso Longitude = other.Longitude
    End Function

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Return Equals(TryCast(obj, clsPosition))
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return Latitude.GetHashCode() Xor Longitude.GetHashCode()
    End Function

#End Region

#Region "Text"

    ''' <summary>The DMS form "523030N 0131545E": latitude at 0 to 6, longitude at 8 to 15.</summary>
    Public Overrides Function ToString() As String
        Return ToString(PositionFormats.DMS)
    End Function

    Public Overloads Function ToString(ByVal Format As PositionFormats) As String
        Return ToString(Format, PositionParts.Both)
    End Function

    ''' <summary>
    ''' DegMin (and the ICAO-like names) "5230N 01316E"; DMS and ddmmssN "523030N 0131545E";
    ''' DecimalDegrees and Format_Decimal "52.5083N 013.2625E"; MinutesAndDecimals "N5230.50 E01315.75";
    ''' Aviation "N52 30.5 E013 15.8"; UserInteface "N 52°30.5' E 013°15.8'". GetPositionFromString reads
    ''' all of them back except UserInteface, once spaces are removed.
    ''' </summary>
    Public Overloads Function ToString(ByVal Format As PositionFormats, ByVal Part As PositionParts) As String
        Dim lat As String = FormatPart(Latitude, 2, "N", "S", Format)
        Dim lon As String = FormatPart(Longitude, 3, "E", "W", Format)
        Select Case Part
            Case PositionParts.Latitude : Return lat
            Case PositionParts.Longitude : Return lon
            Case Else : Return lat & " " & lon
        End Select
    End Function

    Private Shared Function FormatPart(ByVal Value As Double, ByVal DegDigits As Integer, ByVal Pos As String, ByVal Neg As String, ByVal Format As PositionFormats) As String
        Dim hemi As String = If(Value < 0, Neg, Pos)
        Dim v As Double = Math.Abs(Value)
        Dim inv As CultureInfo = CultureInfo.InvariantCulture
        Dim dd As String = New String("0"c, DegDigits)
        Select Case Format
            Case PositionFormats.DMS, PositionFormats.ddmmssN, PositionFormats.DDMM
                Dim s As Long = CLng(Math.Round(v * 3600))
                Return (s \ 3600).ToString(dd) & ((s Mod 3600) \ 60).ToString("00") & (s Mod 60).ToString("00") & hemi
            Case PositionFormats.DecimalDegrees, PositionFormats.Format_Decimal
                Return v.ToString(dd & ".0000", inv) & hemi
            Case PositionFormats.MinutesAndDecimals, PositionFormats.Aviation, PositionFormats.UserInteface
                Dim decimals As Integer = If(Format = PositionFormats.MinutesAndDecimals, 2, 1)
                Dim m As Double = Math.Round(v * 60, decimals)
                Dim deg As Long = CLng(Math.Floor(m / 60))
                Dim mins As String = (m - deg * 60).ToString("00." & New String("0"c, decimals), inv)
                If Format = PositionFormats.MinutesAndDecimals Then Return hemi & deg.ToString(dd) & mins
                If Format = PositionFormats.Aviation Then Return hemi & deg.ToString(dd) & " " & mins
                Return hemi & " " & deg.ToString(dd) & "°" & mins & "'"
            Case Else
                Dim m As Long = CLng(Math.Round(v * 60))
                Return (m \ 60).ToString(dd) & (m Mod 60).ToString("00") & hemi
        End Select
    End Function

    ''' <summary>The ATC route form "5230N01316E"; with ShortForm, whole degrees drop their minutes ("52N020W").</summary>
    Public Shared Function FormatATCPosition(ByVal Position As clsPosition, ByVal ShortForm As Boolean) As String
        Dim text As String = Position.ToString(PositionFormats.DegMin).Replace(" ", "")
        If ShortForm Then text = RemoveZeroMinutes(text)
        Return text
    End Function

    ''' <summary>"5200N02000E" becomes "52N020E"; only when both minutes are zero.</summary>
    Public Shared Function RemoveZeroMinutes(ByVal Position As String) As String
        If Position Is Nothing Then Return Position
        Return Regex.Replace(Position, "^(\d{2})00([NS])(\d{3})00([EW])$", "$1$2$3$4")
    End Function

    Private Shared ReadOnly HemisphereLast As New Regex("^(\d+(?:\.\d+)?)([NS])(\d+(?:\.\d+)?)([EW])$")
    Private Shared ReadOnly HemisphereFirst As New Regex("^([NS])(\d+(?:\.\d+)?)([EW])(\d+(?:\.\d+)?)$")

    ''' <summary>True when Text (spaces ignored) is a latitude/longitude such as "5230N01316E", "52N020W", "45N140W", "N43E150", "52.5N013.25E".</summary>
    Public Shared Function IsPosition(ByVal Text As String) As Boolean
        Return TryParse(Text) IsNot Nothing
    End Function

    ''' <summary>Reads a position written as IsPosition accepts; Nothing for other text.</summary>
    Public Shared Function GetPositionFromString(ByVal Text As String) As clsPosition
        Return TryParse(Text)
    End Function

    Private Shared Function TryParse(ByVal Text As String) As clsPosition
        If String.IsNullOrWhiteSpace(Text) Then Return Nothing
        Dim t As String = Text.Replace(" ", "").ToUpperInvariant()
        Dim latText, latHemi, lonText, lonHemi As String
        Dim m As Match = HemisphereLast.Match(t)
        If m.Success Then
            latText = m.Groups(1).Value : latHemi = m.Groups(2).Value : lonText = m.Groups(3).Value : lonHemi = m.Groups(4).Value
        Else
            m = HemisphereFirst.Match(t)
            If Not m.Success Then Return Nothing
            latHemi = m.Groups(1).Value : latText = m.Groups(2).Value : lonHemi = m.Groups(3).Value : lonText = m.Groups(4).Value
        End If
        Dim lat As Double = ReadDegrees(latText, 2, 90)
        Dim lon As Double = ReadDegrees(lonText, 3, 180)
        If Double.IsNaN(lat) OrElse Double.IsNaN(lon) Then Return Nothing
        Return New clsPosition(If(latHemi = "S", -lat, lat), If(lonHemi = "W", -lon, lon))
    End Function

    ''' <summary>DD, DDMM or DDMMSS (one more degree digit for longitude), each with an optional fraction of its last unit.</summary>
    Private Shared Function ReadDegrees(ByVal Text As String, ByVal DegDigits As Integer, ByVal Max As Double) As Double
        Dim whole As String = Text.Split("."c)(0)
        Dim fraction As Double = Double.Parse("0" & Text.Substring(whole.Length), CultureInfo.InvariantCulture)
        Dim deg, min, sec As Double
        Select Case whole.Length
            Case DegDigits
                deg = CDbl(whole) + fraction
            Case DegDigits + 2
                deg = CDbl(whole.Substring(0, DegDigits)) : min = CDbl(whole.Substring(DegDigits)) + fraction
            Case DegDigits + 4
                deg = CDbl(whole.Substring(0, DegDigits)) : min = CDbl(whole.Substring(DegDigits, 2)) : sec = CDbl(whole.Substring(DegDigits + 2)) + fraction
            Case Else
                Return Double.NaN
        End Select
        If min >= 60 OrElse sec >= 60 Then Return Double.NaN
        Dim value As Double = deg + min / 60 + sec / 3600
        If value > Max Then Return Double.NaN
        Return value
    End Function

#End Region

End Class
