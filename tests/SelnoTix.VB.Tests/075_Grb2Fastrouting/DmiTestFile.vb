' Writes a small DMI forecast file of the European area (Area_37) as the DMI converter lays it out: for
' each level in turn, the units of its elements, one byte per grid point (3447 points a unit). Standard
' levels 850..100 mb hold wind direction/2, wind speed (kt) and temperature+100; the tropopause holds its
' height and temperature; the max-wind level holds direction/2, speed and height (FL/2).
Public Module DmiTestFile
    Public Const PointsPerUnit As Integer = 3447

    ''' <summary>
    ''' Every standard level gets the direction and temperature; the speed is baseSpeed + 5 per level
    ''' above 850 mb, and oddSpeed more at every second grid point.
    ''' </summary>
    Public Sub Write(ByVal path As String, ByVal direction As Integer, ByVal baseSpeed As Integer, ByVal temperature As Integer, Optional ByVal maxWindFL As Integer = 510, Optional ByVal oddSpeed As Integer = 0)
        Dim units As New List(Of Byte)
        For level As Integer = 0 To 9
            units.Add(CByte(direction \ 2))
            units.Add(CByte(baseSpeed + 5 * level))
            units.Add(CByte(temperature + 100))
        Next
        units.Add(CByte(360 \ 2)) : units.Add(CByte(temperature + 100))               ' tropopause
        units.Add(CByte(direction \ 2)) : units.Add(CByte(baseSpeed + 60)) : units.Add(CByte(maxWindFL \ 2)) ' max wind
        Using f As New FileStream(path, FileMode.Create)
            For u As Integer = 0 To units.Count - 1
                For i As Integer = 1 To PointsPerUnit
                    f.WriteByte(CByte(units(u) + If(u Mod 3 = 1 AndAlso u < 30 AndAlso i Mod 2 = 1, oddSpeed, 0)))
                Next
            Next
        End Using
    End Sub

    ''' <summary>The file name of a forecast time: "D" and the time as yMMddHH.</summary>
    Public Function FileName(ByVal time As DateTime) As String
        Return "D" & time.ToString("yyMMddHH").Substring(1) & ".DMI"
    End Function
End Module
