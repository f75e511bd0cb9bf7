' Keeps one process-wide hit counter in a shared field. Callers reset it, bump it once at each
' point they want to count, and then show the running total in a message box. The field is public,
' so it can also be read directly.
Namespace FastroutingData
    Public Class DebugData
        Public Shared HitCounter As Integer

        Public Shared Sub ClearHitCounter()
            Try
                HitCounter = 0
            Catch ex As Exception
                Throw New Exception
            End Try
        End Sub

        Public Shared Sub IncreaseHitCounter()
            Try
                HitCounter += 1
            Catch ex As Exception
                Throw New Exception
            End Try
        End Sub

        Public Shared Sub ShowHitCounts()
            Try
                MsgBox("Hit count: " & HitCounter.ToString)
            Catch ex As Exception
                Throw New Exception
            End Try
        End Sub
    End Class
End Namespace
