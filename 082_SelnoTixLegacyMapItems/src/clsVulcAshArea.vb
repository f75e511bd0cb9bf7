''' <summary>
''' Groups the descriptive texts of one volcanic-ash zone (volcano and zone names, validity and
''' concentration) with the list of map shapes that draw it. The constructor stores a reference to
''' the given list rather than a copy.
''' </summary>
Public Class clsVulcAshArea
    Public Property VolcanoName As String
    Public Property UniqueVaZoneName As String
    Public Property ValidityString As String
    Public Property Concentration As String
    Public Property MapShapes() As List(Of clsMapShape)
    Public Sub New(volcanoName As String, uniqueVaZoneName As String, validityString As String, concentration As String, mapShape As List(Of clsMapShape))
        Me.VolcanoName = volcanoName
        Me.UniqueVaZoneName = uniqueVaZoneName
        Me.ValidityString = validityString
        Me.Concentration = concentration
        Me.MapShapes = mapShape
    End Sub
End Class
