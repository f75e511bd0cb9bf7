''' <summary>
''' One entry of a conditional route availability message (CRAM): the airway part From/To that it
''' opens (LACDR) or closes (LCATSRTE, see CRAMAvailabilityType) between ValidFrom and ValidTo, for
''' the levels FlightLevelFrom to FlightLevelTo (written "F245").
''' </summary>
Public Class clsCRAMData
    Public Property AirRouteDesignator As String
    Public Property AirRouteType As String
    Public Property FromPt As String
    Public Property ToPt As String
    Public Property FlightLevelFrom As String
    Public Property FlightLevelTo As String
    Public Property ValidFrom As Date
    Public Property ValidTo As Date
End Class
