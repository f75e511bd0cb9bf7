Imports System.Messaging

Namespace LegacyErrorReporting
    ' An error report goes to the private queue TSERRORQUE with the flags of its media type.
    ' Needs a message queue: under Mono, System.Messaging's RabbitMQ provider and a RabbitMQ server on this machine.
    Public Class ErrorClientTests
        <Fact>
        Public Sub ErrorIsQueuedWithTheFlagsOfItsMedia()
            Dim subject = "VB test " & Guid.NewGuid().ToString("N")
            ErrorClient.SendError(ErrorMediaType.LogAndSMS, subject, "body text", "description")

            Dim queue = ErrorClient.GetQ(".\private$\TSERRORQUE")
            queue.Formatter = New XmlMessageFormatter(New Type() {GetType(ErrorClient.TSErrorStructure)})
            Dim received As ErrorClient.TSErrorStructure
            Do
                received = CType(queue.Receive(TimeSpan.FromSeconds(10)).Body, ErrorClient.TSErrorStructure)
            Loop Until received.Subject = subject
            Assert.Equal("body text", received.Body)
            Assert.Equal("description", received.ErrorDescription)
            Assert.True(received.LogOnDisk AndAlso received.SendAsSMS AndAlso received.DisplayInTaskbar)
            Assert.False(received.SendAsMail)
        End Sub
    End Class
End Namespace
