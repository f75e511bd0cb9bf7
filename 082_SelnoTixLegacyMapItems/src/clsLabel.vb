Imports System.Drawing

''' <summary>A text label placed at a pixel of the map, with its angle, offset and colour.</summary>
Public Class clsLabel
    Public Property Location As Point
    Public Property Text As String
    Public Property Angle As Single
    Public Property Vertical As Boolean
    Public Property Offset As Point
    Public Property LabelColor As Color

    Public Sub New(ByVal Location As Point, ByVal Text As String, ByVal Angle As Single, ByVal Vertical As Boolean, ByVal Offset As Point, ByVal Color As Color)
        Me.Location = Location
        Me.Text = Text
        Me.Angle = Angle
        Me.Vertical = Vertical
        Me.Offset = Offset
        Me.LabelColor = Color
    End Sub
End Class
