' Keeps the user graphics list and per-kind sequence counters for arcs, radials and bulls-eyes.
' Each counter function returns its current value and then adds one. ClearUserGraphics empties the
' shared list and resets the arc, radial and UDWP counters, but not the bulls-eye counter, which
' keeps counting across clears.
Namespace FastroutingData
Public Class UserGraphics
    Private Shared pBullsEyeCounter As Integer
    Private Shared pRadialCounter As Integer
    Private Shared pArcCounter As Integer

    Public Shared Sub ClearUserGraphics()
        Try
            DataLists.UserGraphics.Clear()
            UDWPData.ResetUDWPCounter()
            ' Resetting here makes the next RadialCounter call return 0.
            pRadialCounter = 0
            pArcCounter = 0
        Catch ex As Exception
            Throw New Exception("clsSQLData - ClearUserGraphics", ex)
        End Try
    End Sub


    Public Shared Function ArcCounter() As Integer
        Try
            Dim C As Integer = pArcCounter
            pArcCounter += 1
            Return C
        Catch ex As Exception
            Throw New Exception("clsSQLData - ArcCounter", ex)
        End Try
    End Function

    Public Shared Function RadialCounter() As Integer
        Try
            Dim C As Integer = pRadialCounter
            pRadialCounter += 1
            Return C
        Catch ex As Exception
            Throw New Exception("clsSQLData - RadialCounter", ex)
        End Try
    End Function

    Public Shared Function BullsEyeCounter() As Integer
        Try
            Dim C As Integer = pBullsEyeCounter
            pBullsEyeCounter += 1
            Return C
        Catch ex As Exception
            Throw New Exception("clsSQLData - BullsEyeCounter", ex)
        End Try
    End Function
End Class
End Namespace
