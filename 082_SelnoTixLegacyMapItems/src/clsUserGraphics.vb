''' <summary>
''' A graphic the user drew on the map (a radial, an arc or a bulls-eye); FastroutingData keeps the
''' list of them.
''' </summary>
Public Class clsUserGraphics
    ''' <summary>ARC, RADIAL, UDWP or BULLSEYE.</summary>
    Public Property Type As String
    Public Property Id As String
    Public Property Position As Legacy.Navigation.clsPosition
    ''' <summary>Course of a radial, degrees.</summary>
    Public Property Radial As Double
    ''' <summary>Length of a radial or radius of an arc, NM.</summary>
    Public Property Distance As Double
End Class
