Imports SelnoTix.Legacy.Navigation
Imports PPSData.FastroutingData

''' <summary>
''' The area the engine loads NAV2 data for: the corners around departure and destination, as
''' Fastrouting's map computes them (PPSData's MapData).
''' </summary>
Public Module AreaBoundsCalculator
    Public Function GetStartEndPos(ByVal Pos1 As clsPosition, ByVal Pos2 As clsPosition) As List(Of clsPosition)
        Return MapData.GetStartEndPos(Pos1, Pos2)
    End Function

    Public Function GetBLTRPositions(ByVal StartPos As clsPosition, ByVal EndPos As clsPosition) As List(Of clsPosition)
        Return MapData.GetBLTRPositions(StartPos, EndPos)
    End Function
End Module
