' Stand-in for the twips/pixels conversions of the VB6 compatibility library
' (Microsoft.VisualBasic.Compatibility.VB6.Support), which is not to be had. A twip is 1/1440 inch;
' the screen is taken at 96 pixels per inch, 15 twips a pixel.
Namespace Microsoft.VisualBasic.Compatibility.VB6
    Public Module Support
        Private Const TwipsPerPixel As Double = 1440.0 / 96.0

        Public Function TwipsToPixelsX(ByVal x As Double) As Double
            Return x / TwipsPerPixel
        End Function

        Public Function TwipsToPixelsY(ByVal y As Double) As Double
            Return y / TwipsPerPixel
        End Function

        Public Function PixelsToTwipsX(ByVal x As Double) As Double
            Return x * TwipsPerPixel
        End Function

        Public Function PixelsToTwipsY(ByVal y As Double) As Double
            Return y * TwipsPerPixel
        End Function
    End Module
End Namespace
