' Holds the application-wide default colours for map layers, route drawing, procedures and
' overlays as shared fields. They are public and writable, so assigning one changes the default
' for every object created afterwards anywhere in the program. Because Color is a structure,
' objects that have already copied a value keep it. Other map item classes read these fields when
' they are constructed, for example the restricted-area default and the rubber-band line's
' great-circle colour.
Imports System.Drawing
Public Class Colors
    Public Shared ChartLineColor As Color = Color.Chocolate
    ''' <summary>
    ''' This value is parsed from a string by ColorTranslator.FromHtml during the class's shared
    ''' initialisation, unlike the neighbouring named colours.
    ''' </summary>
    Public Shared GridMoraColor As Color = ColorTranslator.FromHtml("&HFFC896")
    Public Shared WaterColor As Color = Color.LightSteelBlue
    Public Shared ChartColor As Color = Color.Wheat

    'Shape Layer Colors
    Public Shared FIRColor As Color = Color.Violet
    Public Shared NFZColor As Color = Color.Red
    Public Shared AWYColor As Color = Color.Blue
    Public Shared AWYFixColor As Color = Color.Blue
    Public Shared UDWPColor As Color = Color.Red
    Public Shared APTColor As Color = Color.Black
    Public Shared RwyColor As Color = Color.Orange
    Public Shared RVSMColor As Color = Color.White
    Public Shared NDBColor As Color = Color.LimeGreen
    Public Shared VORColor As Color = Color.DarkOrange
    Public Shared TACANColor As Color = Color.DarkOrange

    Public Shared ZoomCrossColor As Color = Color.Red
    Public Shared BullsEyeColor As Color = Color.Red
    Public Shared RoutePointColor As Color = Color.White
    Public Shared RouteLineAWYColor As Color = Color.DarkTurquoise
    Public Shared RouteLineDCTColor As Color = Color.YellowGreen
    Public Shared PriceCalcRouteLineColor As Color = Color.Chocolate
    Public Shared STARColor As Color = Color.Pink
    Public Shared ArrPointsColor As Color = Color.White
    Public Shared SIDColor As Color = Color.Pink
    Public Shared DepPointsColor As Color = Color.White

    Public Shared SRSColor As Color = Color.DarkRed
    Public Shared GridLineColor As Color = Color.Black
    Public Shared GreatCircleColor As Color = Color.Red
    Public Shared EropsCirclesColor As Color = Color.Cyan
    Public Shared STARLabelColor As Color = Color.White
    Public Shared SIDLabelColor As Color = Color.White

    Public Shared ConnectingAwyColor As Color = Color.Green
    Public Shared ConnectingSRSColor As Color = Color.Green

    Public Shared TacanRouteColor As Color = Color.DarkGreen

    Public Shared RestrAreaColor As Color = Color.Red
    Public Shared VulcAshAreaColor As Color = Color.Red
    Public Shared OppositeNATColor As Color = Color.PaleVioletRed
    Public Shared InactiveNATColor As Color = Color.PaleGreen

    Public Shared OppositeTrackLabelColor As Color = Color.SlateGray
End Class
