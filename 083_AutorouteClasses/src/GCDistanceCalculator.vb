' Sets each autoroute segment's Dist to the great-circle distance between its start and end
' positions, either for one segment or across a whole dictionary. Segments missing either endpoint
' keep their existing Dist. Failures are rethrown as a new Exception holding the original text.
Imports ASGeometry

Public Class GCDistanceCalculator
    Inherits DistanceCalculator
    Public Event DistCalc_Action(ByVal Action As String)
    Sub New()
        MyBase.New()
    End Sub
    Overrides Sub CalcDist(ByVal ARSegment As clsAutoRouteSegment)
        Try
            If ARSegment.StartPos Is Nothing Or ARSegment.SlutPos Is Nothing Then
            Else
                ARSegment.Dist = ARSegment.StartPos.GCDistanceTo(ARSegment.SlutPos)
            End If
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub
    Overrides Sub CalcDist(ByVal ARSegmentList As Dictionary(Of String, clsAutoRouteSegment))
        Dim ARSeg As clsAutoRouteSegment
        Dim Key As String
        Try
            For Each Key In ARSegmentList.Keys
                ' Only a property of the stored segment object changes, so the dictionary is not
                ' modified during the key loop.
                ARSeg = ARSegmentList(Key)
                If ARSeg.StartPos Is Nothing Or ARSeg.SlutPos Is Nothing Then
                Else
                    ARSeg.Dist = ARSeg.StartPos.GCDistanceTo(ARSeg.SlutPos)
                End If
            Next
        Catch ex As Exception
            Throw New Exception(ex.ToString)
        End Try
    End Sub
End Class
