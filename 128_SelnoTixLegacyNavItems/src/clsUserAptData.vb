''' <summary>
''' An airport the user defined, not in the navigation data: known by its identifier and position
''' (and what else the user gave) like any other airport.
''' </summary>
Public Class clsUserAptData
    Inherits clsAPT
    Public Property Remarks As String = ""
End Class
