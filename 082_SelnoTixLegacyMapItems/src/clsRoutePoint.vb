' Holds a route point's position and drawing colour; the colour is white unless the colour-taking
' constructor sets it, and neither value can change after construction.
Imports System.Drawing
Public Class clsRoutePoint
    Private _Center As Legacy.Navigation.clsPosition
    Private _Color As Color = Color.White
    Private _SizeInPixels As Integer = 25
    Public ReadOnly Property Center() As Legacy.Navigation.clsPosition
        Get
            Return _Center
        End Get
    End Property
    Public ReadOnly Property Color() As Color
        Get
            Return _Color
        End Get
    End Property

    Public Sub New(ByVal Center As Legacy.Navigation.clsPosition)
        _Center = Center
    End Sub
    Public Sub New(ByVal Color As Color, ByVal Center As Legacy.Navigation.clsPosition)
        Me.New(Center)
        _Color = Color
    End Sub
End Class
