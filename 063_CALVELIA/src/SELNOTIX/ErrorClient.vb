' Builds error records and posts them as XML messages to a private queue on the local machine,
' creating the queue the first time it is needed. The Media overload of SendError turns a delivery
' choice into the structure's flags and stamps the time, then hands the record to the structure
' overload. That overload gets the queue through GetQ, sets the formatter, sends and disposes.
Imports System.Messaging
Namespace SELNOTIX
Public Class ErrorClient

    ''' <summary>
    ''' Each public field becomes an element in the queued XML. The Media overload of SendError sets
    ''' the four Boolean flags and Time.
    ''' </summary>
    Public Structure TSErrorStructure
        Public SourceName As String
        Public Time As DateTime
        Public Subject As String
        Public Body As String
        Public ErrorDescription As String
        Public SendAsSMS As Boolean
        Public SendAsMail As Boolean
        Public LogOnDisk As Boolean
        Public DisplayInTaskbar As Boolean
    End Structure


    Private CSourceName As String
    Private CProject As String


    ''' <summary>
    ''' Both values default to the text "N/A" when the caller leaves them out.
    ''' </summary>
    Public Sub New(Optional ByVal SourceName As String = "N/A", Optional ByVal Project As String = "N/A")
        CSourceName = SourceName
        CProject = Project
    End Sub


    '*
    '* Send a TSError
    '*

    Public Shared Function SendError(ByVal Media As ErrorMediaType, ByVal Subject As String, ByVal Body As String, Optional ByVal ErrDescription As String = "N/A") As Boolean
        ' All flags start False. A Media value matching no case still sends an error, with no
        ' delivery flags set.
        Dim TsErr As TSErrorStructure
        ' Every case sets DisplayInTaskbar. For example, both_LocalOnMail sets taskbar, disk and
        ' mail, leaving SendAsSMS False, while both_SmsMail sets all four flags.
        Select Case Media
            Case ErrorMediaType.localOnly
                TsErr.LogOnDisk = True
                TsErr.DisplayInTaskbar = True
            Case ErrorMediaType.mailOnly
                TsErr.SendAsMail = True
                TsErr.DisplayInTaskbar = True
            Case ErrorMediaType.taskBarOnly
                TsErr.DisplayInTaskbar = True
            Case ErrorMediaType.smsOnly
                TsErr.SendAsSMS = True
                TsErr.DisplayInTaskbar = True
            Case ErrorMediaType.both_LocalOnMail
                TsErr.DisplayInTaskbar = True
                TsErr.LogOnDisk = True
                TsErr.SendAsMail = True
            Case ErrorMediaType.both_LocalOnSMS
                TsErr.DisplayInTaskbar = True
                TsErr.LogOnDisk = True
                TsErr.SendAsSMS = True
            Case ErrorMediaType.both_SmsMail
                TsErr.DisplayInTaskbar = True
                TsErr.LogOnDisk = True
                TsErr.SendAsSMS = True
                TsErr.SendAsMail = True
        End Select
        TsErr.Subject = Subject
        TsErr.Body = Body
        TsErr.ErrorDescription = ErrDescription
        ' Now is the local clock time of the sending machine.
        TsErr.Time = Now
        ' The result is always True, because the other overload returns True after a successful
        ' Send and otherwise throws.
        Return ErrorClient.SendError(TsErr)
    End Function


    Public Shared Function SendError(ByVal NewError As TSErrorStructure) As Boolean
        'Send the error
        Dim Q As MessageQueue = ErrorClient.GetQ(".\private$\TSERRORQUE")
        With Q
            ' XmlMessageFormatter only handles the types listed here. The structure goes onto the
            ' queue as XML.
            .Formatter = New XmlMessageFormatter(New Type() {GetType(ErrorClient.TSErrorStructure)})
        End With
        Q.Send(NewError)
        Q.Dispose()
        Return True
    End Function


    Public Shared Function GetQ(ByVal queueName As String) As MessageQueue
        'Create a Q if it doesnt already exist.
        If Not MessageQueue.Exists(queueName) Then
            Try
                ' Create returns a MessageQueue for the new queue, so callers never need a second
                ' lookup.
                Return MessageQueue.Create(queueName)
            Catch e As Exception
                Dim errMsg As [String] = "Error Creating Queue"
                ' The original exception is kept as the inner exception, so callers can still see
                ' why creation failed.
                Throw New Exception(errMsg, e)
            End Try
        Else
            Try
                Return New MessageQueue(queueName)
            Catch e As Exception
                Dim errMsg As [String] = "Error Getting Queue"
                Throw New Exception(errMsg, e)
            End Try
        End If
    End Function
End Class
End Namespace
