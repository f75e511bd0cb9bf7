' The notices the licence check leaves for the user (e.g. module codes that could not be renewed);
' the program shows Messages and clears them.
Public Class ASMessage
    Private Shared ReadOnly s_Instance As New ASMessage()

    Public Shared ReadOnly Property Instance As ASMessage
        Get
            Return s_Instance
        End Get
    End Property

    Public ReadOnly Property Messages As New List(Of String)

    Public Sub Add(ByVal message As String)
        SyncLock Messages
            Messages.Add(message)
        End SyncLock
    End Sub
End Class
