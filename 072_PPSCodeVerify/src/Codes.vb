' The code set of a PPS account that Verify and VerifyWeb fill from the customer-code service
' and keep as XML (MFileLocationsManager.UserCodeXMLFilePath); CreatedDate tells the day it was fetched,
' and a file without it counts as never fetched.
<Serializable()>
Public Class Codes
    Public Property CreatedDate As Date
    Public Property CustomerID As Integer
    Public Property List As New List(Of Integer)
    Public Property TreeLetterCode As String = String.Empty
    Public Property AreaCode As String = String.Empty
    Public Property GeoCoverage As String = String.Empty
    Public Property MaxWeight As Integer
    Public Property MaxWeightServiceProvider As Integer
    Public Property ACUKWIK As Boolean
    Public Property AMEXSY_SMS As Boolean
    Public Property AMEXSY As Boolean
    Public Property PriceCalc As Boolean
    Public Property FBO As Boolean
    Public Property ADS As Boolean
    Public Property NOTAM As Boolean
    Public Property Crewbriefing As Boolean
    Public Property Overflight As Boolean
    Public Property EROPSETOPS As Boolean
    Public Property RECALC As Boolean
    Public Property ScheduleFlightPlanning As Boolean
    Public Property MissionManager As Boolean
    Public Property RaimPrediction As Boolean
    Public Property FlightAgenda As Boolean
    Public Property CountryBorderIntersections As Boolean
    Public Property APGRunwayAnalysis As Boolean
    Public Property ICAOFlightPlanning As Boolean
    Public Property RouteOptimization As Boolean
    Public Property WSIFusionIntegration As Boolean
    Public Property GarneRixRunwayAnalysis As Boolean
    Public Property GarneRixDriftdown As Boolean
    Public Property AutoDispatch As Boolean
    Public Property RunwayToRunway As Boolean
    Public Property RiskAssessment As Boolean
End Class
