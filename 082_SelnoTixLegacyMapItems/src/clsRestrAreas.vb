' Describes a restricted area: its boundary positions, identifying texts, a drawing colour and a
' flight-level band kept as text. Every constructor chains to the positions-only one, and the
' overloads that take a colour then replace the shared FIR default. IntMinFL and IntMaxFL convert
' the text levels to integers on each read.
Imports System.Drawing
Public Class clsRestrAreas
    ''' <summary>
    ''' Copied from Colors.FIRColor when the object is created, so later changes to that shared
    ''' field do not reach this object.
    ''' </summary>
    Private pColor As Color = Colors.FIRColor

    Public Property Positions As List(Of Legacy.Navigation.clsPosition)
    Public Property ID As String = ""
    Public ReadOnly Property Color() As Color
        Get
            Return pColor
        End Get
    End Property

    Public Property Name As String
    Public Property Icao As String
    Public Property MinFL As String
    Public Property MaxFL As String
    Public Property RestrType As String

    Public ReadOnly Property IntMinFL() As Integer
        Get
            Return GetIntMinFL()
        End Get
    End Property

    Public ReadOnly Property IntMaxFL() As Integer
        Get
            Return GetIntMaxFL()
        End Get
    End Property

    Public Sub New(ByVal Positions As List(Of Legacy.Navigation.clsPosition))
        Me.Positions = Positions
    End Sub
    Public Sub New(ByVal Color As Color, ByVal Positions As List(Of Legacy.Navigation.clsPosition))
        Me.New(Positions)
        pColor = Color
    End Sub

    Public Sub New(ByVal Name As String, ByVal Icao As String, ByVal MinFL As String, ByVal MaxFl As String, ByVal RestrType As String, ByVal Positions As List(Of Legacy.Navigation.clsPosition))
        Me.New(Positions)
        Me.Name = Name
        Me.Icao = Icao
        Me.MinFL = MinFL
        Me.MaxFL = MaxFl
        Me.RestrType = RestrType
    End Sub

    Public Sub New(ByVal Name As String, ByVal Icao As String, ByVal MinFL As String, ByVal MaxFl As String, ByVal RestrType As String, ByVal Color As Color, ByVal Positions As List(Of Legacy.Navigation.clsPosition))
        Me.New(Color, Positions)
        Me.Name = Name
        Me.Icao = Icao
        Me.MinFL = MinFL
        Me.MaxFL = MaxFl
        Me.RestrType = RestrType
    End Sub

    ''' <summary>
    ''' Takes the first three characters of a numeric MinFL as the level: "245" gives 245, and
    ''' "0450" gives 45 from "045". Nothing, non-numeric text or text shorter than three characters,
    ''' such as "45", gives 0, the bottom of the band.
    ''' </summary>
    Private Function GetIntMinFL() As Integer
        Dim retVal As Integer = 0

        Try
            If IsNumeric(MinFL) Then
                If (Not (MinFL.Length < 3)) Then
                    retVal = CInt(MinFL.Substring(0, 3))
                End If
            End If

            Return retVal
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

    Private Function GetIntMaxFL() As Integer

        ' Defaults to 999, the open top of the band, when MaxFL is missing, non-numeric or shorter
        ' than three characters; otherwise it is parsed the same way as the minimum.
        Dim retVal As Integer = 999

        Try
            If IsNumeric(MaxFL) Then
                If (Not (MaxFL.Length < 3)) Then
                    retVal = CInt(MaxFL.Substring(0, 3))
                End If
            End If

            Return retVal
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Function

End Class
