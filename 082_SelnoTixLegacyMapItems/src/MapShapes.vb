Imports System.Drawing

''' <summary>Outline of a FIR, with the ICAO code of the FIR.</summary>
Public Class clsFIRShape
    Public Property ID As String
    Public Property FIRIcao As String
    Public Property Positions As New List(Of Legacy.Navigation.clsPosition)
End Class

''' <summary>A country border outline.</summary>
Public Class clsBorderShape
    Public Property ID As String
    Public Property Positions As List(Of Legacy.Navigation.clsPosition)

    Public Sub New(ByVal Positions As List(Of Legacy.Navigation.clsPosition))
        Me.Positions = Positions
    End Sub
End Class

''' <summary>One latitude or longitude line of the chart grid; its label is its Id.</summary>
Public Class clsGridLine
    Public Property Id As String
    Public Property Positions As Legacy.Navigation.clsPosition()

    Public Sub New(ByVal Positions As Legacy.Navigation.clsPosition(), ByVal Id As String)
        Me.Positions = Positions
        Me.Id = Id
    End Sub
End Class

''' <summary>One piece of a drawn great circle track, in the great circle colour unless given one.</summary>
Public Class clsGreatCircleLine
    Public Property Id As String
    Public Property StartPosition As Legacy.Navigation.clsPosition
    Public Property EndPosition As Legacy.Navigation.clsPosition
    Public Property Color As Color

    Public Sub New(ByVal StartPosition As Legacy.Navigation.clsPosition, ByVal EndPosition As Legacy.Navigation.clsPosition, ByVal Id As String)
        Me.New(StartPosition, EndPosition, Id, Colors.GreatCircleColor)
    End Sub

    Public Sub New(ByVal StartPosition As Legacy.Navigation.clsPosition, ByVal EndPosition As Legacy.Navigation.clsPosition, ByVal Id As String, ByVal Color As Color)
        Me.StartPosition = StartPosition
        Me.EndPosition = EndPosition
        Me.Id = Id
        Me.Color = Color
    End Sub
End Class

''' <summary>A no-fly zone.</summary>
Public Class clsNFZData
    Public Property Id As String
End Class

''' <summary>The bulls-eye reference mark on the chart.</summary>
Public Class clsBullsEye
    Public Property Center As Legacy.Navigation.clsPosition
End Class

''' <summary>An ETOPS/EROPS alternate airport, around which the EROPS circle is drawn.</summary>
Public Class clsEropsData
    Public Property Id As String
    Public Property Position As Legacy.Navigation.clsPosition

    Public Sub New(ByVal Id As String)
        Me.Id = Id
    End Sub

    Public Sub New(ByVal Id As String, ByVal Position As Legacy.Navigation.clsPosition)
        Me.New(Id)
        Me.Position = Position
    End Sub
End Class
