''' <summary>An airway line drawn on the map; the map keeps the drawn ones in AirwayLines.</summary>
Public Class AirwayLine
End Class
