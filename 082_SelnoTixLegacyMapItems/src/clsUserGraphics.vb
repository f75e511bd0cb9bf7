''' <summary>
''' A graphic the user drew on the map (a radial, an arc or a bulls-eye); FastroutingData keeps the
''' list of them.
''' </summary>
Public Class clsUserGraphics
End Class
