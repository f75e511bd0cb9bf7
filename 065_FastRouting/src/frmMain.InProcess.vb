Imports PPSData.FastroutingData
Imports SelnoTix.Domain.OceanicTrackParser.Entities
Imports SelnoTix.Legacy.Navigation

''' <summary>
''' FastRouting started inside the planning program (the route data controller, the route
''' editor) on the ini file that program wrote, instead of as a program of its own.
''' </summary>
Partial Public Class frmMain
    ''' <summary>Starts FastRouting on the ini file in this window and returns when it is closed.</summary>
    Public Sub Main(ByVal iniFile As String)
        clsMain.StartInProcess(iniFile, Me)
    End Sub

    ''' <summary>Whether the Pacific tracks apply between the two airports (the map's rule).</summary>
    Public Function ShouldUsePacots(ByVal departureAirportPosition As clsPosition, ByVal destinationAirportPosition As clsPosition) As Boolean
        Return Map.clsMap.ShouldUsePACOTS(departureAirportPosition, destinationAirportPosition)
    End Function

    ''' <summary>The PACOTS tracks the planning program read; the map makes its tracks of them.</summary>
    Public Sub SetPacotsData(ByVal tracks As IEnumerable(Of PacotsTrack))
        DataLists.PACOTSList = If(tracks Is Nothing, New List(Of PacotsTrack), tracks.ToList())
    End Sub
End Class
