' Finds, adds and checks user-defined waypoints held in the shared DataLists.UDWPList and
' DataLists.TempUDWPList, and hands out sequence numbers. Both GetUDWP overloads first collect
' candidates, by distance or by Id, then return the single match or the candidate nearest RefPos,
' and return Nothing when nothing matches. Id matching treats a query of "*" plus a stored Id as
' that Id. The counter is shared state that UserGraphics.ClearUserGraphics resets through
' ResetUDWPCounter.
Imports SelnoTix.Legacy.NavigationData
Imports SelnoTix.Legacy.MapItems

Namespace FastroutingData
Public Class UDWPData
    ''' <summary>
    ''' Next number to hand out; starts at 0 and returns to 0 on ResetUDWPCounter.
    ''' </summary>
    Private Shared pUDWPCounter As Integer

    ''' <summary>
    ''' Gets UDWP which is within FindNavPrecision (from StartData) from RefPos
    ''' </summary>
    ''' <param name="RefPos">Reference position</param>
    ''' <returns>UDWP</returns>
    Public Shared Function GetUDWP(ByVal RefPos As SelnoTix.Legacy.Navigation.clsPosition) As clsMapItem

        Dim UDWPFound As New List(Of clsMapItem)
        Dim UDWPToReturn As clsMapItem = Nothing

        Try
            For Each UDWP As clsMapItem In DataLists.UDWPList
                ' Strict comparison: a waypoint at exactly FindNavPrecision is not a candidate.
                If UDWP.Position.GCDistanceTo(RefPos) < StartData.FindNavPrecision Then UDWPFound.Add(UDWP)
            Next

            If UDWPFound.Count = 1 Then
                UDWPToReturn = UDWPFound(0)
            ElseIf UDWPFound.Count > 1 Then
                ' -1 marks that no distance has been recorded yet. For candidates at 3 and 1 the
                ' first is taken and then replaced by the nearer one, and on equal distances the
                ' earlier item stays.
                Dim LastDistance As Double = -1
                For Each UDWP As clsMapItem In UDWPFound
                    If LastDistance = -1 OrElse UDWP.Position.GCDistanceTo(RefPos) < LastDistance Then
                        LastDistance = UDWP.Position.GCDistanceTo(RefPos)
                        UDWPToReturn = UDWP
                    End If
                Next
            End If

            GetUDWP = UDWPToReturn
        Catch ex As Exception
            ' Errors from the loops, such as a list that is still Nothing, are rethrown wrapped
            ' with the original as inner exception.
            Throw New Exception("PPSData - clsSQLData", ex)
        End Try
    End Function

    Public Shared Sub AddUDWP(ByVal MI As clsMapItem)

        ' Items that are Nothing, have no Item, or are not of type UDWP are ignored without error;
        ' duplicates are not checked.
        If MI IsNot Nothing AndAlso MI.Item IsNot Nothing AndAlso MI.Type = MapItemType.UDWP Then
            DataLists.UDWPList.Add(MI)
        End If
    End Sub

    ''' <summary>
    ''' Gets UDWP which Id is given Id. if RefPos is not nothing, the nearest
    ''' UDWP will be returned
    ''' </summary>
    ''' <param name="Id">Id</param>
    ''' <param name="RefPos">Reference position</param>
    ''' <returns>UDWP</returns>
    Public Shared Function GetUDWP(ByVal Id As String, ByVal RefPos As SelnoTix.Legacy.Navigation.clsPosition) As clsMapItem

        Dim UDWPFound As New List(Of clsMapItem)
        Dim UDWPToReturn As clsMapItem = Nothing

        Try
            For Each UDWP As clsMapItem In DataLists.UDWPList
                ' A query "*ABC" matches a stored Id "ABC" as well as an exact "ABC".
                If UDWP.Id = Id OrElse "*" & UDWP.Id = Id Then UDWPFound.Add(UDWP)
            Next

            ' With one match RefPos is not used at all; only several matches with the same Id need
            ' it to pick the nearest.
            If UDWPFound.Count = 1 Then
                UDWPToReturn = UDWPFound(0)
            ElseIf UDWPFound.Count > 1 Then
                Dim LastDistance As Double = -1
                For Each UDWP As clsMapItem In UDWPFound
                    If LastDistance = -1 OrElse UDWP.Position.GCDistanceTo(RefPos) < LastDistance Then
                        LastDistance = UDWP.Position.GCDistanceTo(RefPos)
                        UDWPToReturn = UDWP
                    End If
                Next
            End If

            GetUDWP = UDWPToReturn
        Catch ex As Exception
            Throw New Exception("PPSData - clsSQLData", ex)
        End Try
    End Function

    Public Shared Function IsUDWP(ByVal NavId As String) As Boolean

        Dim tmpSeeked As Boolean = False

        Try
            For Each UDWP In DataLists.UDWPList
                ' Same matching as GetUDWP by Id, but it stops at the first hit.
                If UDWP.Id = NavId OrElse "*" & UDWP.Id = NavId Then
                    tmpSeeked = True
                    Exit For
                End If
            Next
            Return tmpSeeked
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

    Public Shared Function IsTempUDWP(ByVal NavId As String) As Boolean

        Dim tmpSeeked As Boolean = False

        Try
            ' Looks only in the temporary list, not in UDWPList.
            For Each UDWP In DataLists.TempUDWPList
                If UDWP.Id = NavId OrElse "*" & UDWP.Id = NavId Then
                    tmpSeeked = True
                    Exit For
                End If
            Next
            Return tmpSeeked
        Catch ex As Exception
            Throw New Exception("Map - clsMap", ex)
        End Try
    End Function

    Public Shared Function UDWPCounter() As Integer
        Try
            Dim C As Integer = pUDWPCounter
            ' Post-increment: after a reset the first call returns 0, the next 1.
            pUDWPCounter += 1
            Return C
        Catch ex As Exception
            Throw New Exception("clsSQLData - UDWPCounter", ex)
        End Try
    End Function

    ''' <summary>
    ''' Called by UserGraphics.ClearUserGraphics so numbering restarts at 0 once graphics are
    ''' cleared.
    ''' </summary>
    Public Shared Sub ResetUDWPCounter()
        Try
            pUDWPCounter = 0
        Catch ex As Exception
            Throw New Exception("clsSQLData - UDWPCounter", ex)
        End Try
    End Sub
End Class
End Namespace
