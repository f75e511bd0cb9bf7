' Wraps a message queue created without a path and declares a NewMessage event that passes a
' message as an Object.
Imports System.Messaging
Namespace SELNOTIX
Public Class SafeQue

    Private WithEvents MyQue As MessageQueue
    Public Delegate Sub NewMessageEventHandler(ByVal Message As Object)
    Public Event NewMessage As NewMessageEventHandler

    Public Sub New()
        MyQue = New MessageQueue
    End Sub

End Class
End Namespace
