' Adds a geographic position to an integer x/y point, so one object carries both a map coordinate
' and a latitude and longitude. Each constructor creates an empty clsPosition, and the DMS setters
' then fill it in place. clsMapItem reads Position from here when its MapPoint is set.
Imports SelnoTix.Legacy.Navigation
Imports System.Text

'Class clsMapPoint
Public Class clsMapPoint
    Inherits clsPoint

#Region " Objectvariables "
    Private _Position As clsPosition
    Private _Degrees As Integer
    Private _Minutes As Integer
    Private _Secunds As Integer
    Private _strHemisphere As String

#End Region


#Region " Properties "

    Public Property Position() As clsPosition
        Get
            Return _Position
        End Get
        Set(ByVal value As clsPosition)
            _Position = value
        End Set
    End Property
    ''' <summary>
    ''' Converts degrees, minutes and seconds to signed decimal degrees. Only an exact upper-case
    ''' "S" makes the value negative; any other text gives a positive value. For example, 45, 30, 0,
    ''' "S" gives -(45 + 0.5 + 0) = -45.5. The result is held as a Single before it is stored, and
    ''' Position must not be Nothing.
    ''' </summary>
    Public Sub SetLatitudeDMS(ByVal Degrees As Integer, ByVal Minutes As Integer, ByVal Seconds As Integer, ByVal strHemisphere As String)
        Dim LatValue As Single

        'Try to make latitude value.
        LatValue = If(strHemisphere = "S", -1, 1) * (Degrees + CDbl(Minutes / 60) + CDbl(Seconds / 3600))
        Me.Position.Latitude = LatValue
    End Sub

    ''' <summary>
    ''' Same conversion for longitude, with "W" as the negative hemisphere; for example, 122, 15,
    ''' 36, "W" gives -(122 + 0.25 + 0.01) = -122.26.
    ''' </summary>
    Public Sub SetLongitudeDMS(ByVal Degrees As Integer, ByVal Minutes As Integer, ByVal Seconds As Integer, ByVal strHemisphere As String)
        Dim LonValue As Single

        'Try to make longitude value.
        LonValue = If(strHemisphere = "W", -1, 1) * (Degrees + CDbl(Minutes / 60) + CDbl(Seconds / 3600))
        Me.Position.Longitude = LonValue
    End Sub

#End Region

#Region " Constructor "

    Public Sub New()
        MyBase.New()
        _Position = New clsPosition
    End Sub

    ''' <summary>
    ''' Copies only x and y from the given point; if that point is a clsMapPoint, its position is
    ''' not carried over.
    ''' </summary>
    Public Sub New(ByVal Point As clsPoint)
        Call Me.New(Point.x, Point.y)
    End Sub

    Public Sub New(ByVal x As Integer, ByVal y As Integer)

        Call MyBase.New(x, y)
        _Position = New clsPosition

    End Sub

#End Region

#Region " Methods, Functions "

    ''' <summary>
    ''' Declared with Overloads, not Overrides, so this text is returned only through a clsMapPoint
    ''' reference; through a clsPoint or Object reference the "x, y" text of clsPoint is returned.
    ''' </summary>
    Public Overloads Function ToString() As String
        Try
            Return Position.ToString
        Catch ex As Exception
            Throw New Exception("MapItems - clsMapItems", ex)
        End Try

    End Function

    ''' <summary>
    ''' Gives the screen coordinates, a dash, then the position text, e.g. "120, 45-" followed by
    ''' the position.
    ''' </summary>
    Public Overloads Function ToString(ByVal ShowMapCoord As Boolean) As String
        Dim sbOutput As New StringBuilder
        Try
            ' MyBase.ToString gives the "x, y" text from clsPoint, and Me.ToString() resolves to
            ' the parameterless overload above, which gives the position text.
            sbOutput.Append(MyBase.ToString)
            sbOutput.Append("-")
            sbOutput.Append(Me.ToString())

            Return sbOutput.ToString

        Catch ex As Exception
            Throw New Exception("MapItems - clsMapItems", ex)
        End Try

    End Function

#End Region


End Class  'clsMapPoint
