' Turns one raw navigation record into a map item. The short GetNavItem overload forwards to the
' full one with a flight level range of 0 to 999 and wraps any failure. The full overload scales
' the coordinates and frequency, picks a navigation item class from the one-letter type code, and
' copies the record fields onto it. It then wraps that item in a clsMapItem, which is returned, or
' Nothing when the code is not recognised.
Imports SelnoTix.Legacy.NavItems
Imports SelnoTix.Legacy.Navigation
Public Class MapItems
    Public Shared Function GetNavItem(ByVal Type As String, ByVal Id As String, _
                    ByVal Lat As Double, ByVal Lon As Double, ByVal Icao As String, _
                    ByVal Name As String, ByVal Awy As String, ByVal Freq As Double, _
                    ByVal Var As Int32, ByVal Nummer As Int32, ByVal FIR As String, _
                    ByVal RVSMEnEx As String, ByVal MNPSEnex As String, ByVal PositionFactor As Integer) As clsMapItem
        Try
            ' Errors raised by the full overload are already wrapped there, so a caller of this
            ' overload sees them nested twice.
            Return GetNavItem(Type, Id, Lat, Lon, Icao, Name, Awy, Freq, Var, Nummer, FIR, RVSMEnEx, MNPSEnex, 0, 999, PositionFactor)
        Catch ex As Exception
            Throw New System.Exception("MapItems - clsMAPItems", ex)
        End Try
    End Function
    Public Shared Function GetNavItem(ByVal Type As String, ByVal Id As String, _
                   ByVal Lat As Double, ByVal Lon As Double, ByVal Icao As String, _
                   ByVal Name As String, ByVal Awy As String, ByVal Freq As Double, _
                   ByVal Var As Int32, ByVal Nummer As Int32, ByVal FIR As String, _
                   ByVal RVSMEnEx As String, ByVal MNPSEnEx As String, ByVal MinFl As Integer, ByVal MaxFl As Integer, ByVal PositionFactor As Integer) As clsMapItem

        Dim result As clsMapItem
        Dim Position As clsPosition
        Try
            ' An empty entry/exit flag becomes "0", so the checks below can treat "0" alone as
            ' "not set".
            If RVSMEnEx = "" Then RVSMEnEx = "0"
            If MNPSEnEx = "" Then MNPSEnEx = "0"
            ' Coordinates come in as scaled values, for example Lat 5123 with PositionFactor 100
            ' gives 51.23.
            Position = New clsPosition(CType(Lat / PositionFactor, Double), CType(Lon / PositionFactor, Double))
            ' Frequency is stored in hundredths, so 11370 becomes 113.7.
            Dim dFreq As Double = CType(Freq / CType(100, Double), Double)
            Dim Maestro As clsNAVItem

            ' A set RVSM entry/exit flag overrides the given code, so such a point is always built
            ' as clsRVSM, whatever its type letter was.
            If RVSMEnEx <> "0" Then
                Type = "R"
            End If
            ' A code outside these cases leaves result as Nothing, and that is what the method
            ' returns.
            Select Case Type
                Case "A", "I", "O"
                    Maestro = New clsAWYFix(Position, Id)
                    Maestro.Icao = Icao
                    Maestro.Name = Name
                    Maestro.Awy = Awy
                    Maestro.Freq = dFreq
                    Maestro.Var = Var
                    Maestro.FIR = FIR
                    Maestro.RVSMEnEx = RVSMEnEx
                    Maestro.MNPSEnEx = MNPSEnEx
                    Maestro.Number = Nummer
                    result = New clsMapItem(DirectCast(Maestro, clsAWYFix))
                    ' Type "O" and MNPS entry/exit fixes stay clsAWYFix objects, but the map item
                    ' is retyped as MNPSPoint.
                    If Type = "O" Or MNPSEnEx <> "0" Then
                        result.Type = MapItemType.MNPSPoint
                    End If
                Case "N"
                    Maestro = New clsNDB(Position, Id)
                    Maestro.Icao = Icao
                    Maestro.Name = Name
                    Maestro.Awy = Awy
                    Maestro.Freq = dFreq
                    Maestro.Var = Var
                    Maestro.FIR = FIR
                    Maestro.RVSMEnEx = RVSMEnEx
                    Maestro.MNPSEnEx = MNPSEnEx
                    Maestro.Number = Nummer
                    result = New clsMapItem(DirectCast(Maestro, clsNDB))
                Case "T"
                    Maestro = New clsTACAN(Position, Id)
                    Maestro.Icao = Icao
                    Maestro.Name = Name
                    Maestro.Awy = Awy
                    Maestro.Freq = dFreq
                    Maestro.Var = Var
                    Maestro.FIR = FIR
                    Maestro.RVSMEnEx = RVSMEnEx
                    Maestro.MNPSEnEx = MNPSEnEx
                    Maestro.Number = Nummer
                    result = New clsMapItem(DirectCast(Maestro, clsTACAN))
                Case "R"
                    Maestro = New clsRVSM(Position, Id)
                    Maestro.Icao = Icao
                    Maestro.Name = Name
                    Maestro.Awy = Awy
                    Maestro.Freq = dFreq
                    Maestro.Var = Var
                    Maestro.FIR = FIR
                    Maestro.RVSMEnEx = RVSMEnEx
                    Maestro.MNPSEnEx = MNPSEnEx
                    Maestro.Number = Nummer
                    result = New clsMapItem(DirectCast(Maestro, clsRVSM))
                ' A DME fix ("D") is built as a clsVOR, the same as a VOR.
                Case "V", "D" 'DME fix
                    Maestro = New clsVOR(Position, Id)
                    Maestro.Icao = Icao
                    Maestro.Name = Name
                    Maestro.Awy = Awy
                    Maestro.Freq = dFreq
                    Maestro.Var = Var
                    Maestro.FIR = FIR
                    Maestro.RVSMEnEx = RVSMEnEx
                    Maestro.MNPSEnEx = MNPSEnEx
                    Maestro.Number = Nummer
                    result = New clsMapItem(DirectCast(Maestro, clsVOR))
            End Select
            ' The record number is set on the map item as well as on the wrapped navigation item.
            If Not result Is Nothing Then
                result.Number = Nummer
            End If
            Return result

        Catch ex As Exception
            Throw New System.Exception("MapItems - clsMAPItems", ex)
        End Try
    End Function
End Class
