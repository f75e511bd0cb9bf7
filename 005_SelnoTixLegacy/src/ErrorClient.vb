' Packages an error report into a TSErrorStructure and posts it to the local private queue
' TSERRORQUE, creating the queue when it does not yet exist. The media-based SendError turns an
' ErrorMediaType into delivery flags and stamps the time. It then hands off to the structure-based
' SendError, which gets the queue through GetQ and sends the structure as XML.
Imports System.IO
Imports System.Messaging
Imports System.Data.SqlClient

Public Class ErrorClient
	Private CSourceName As String
	Private CProject As String

	Public Sub New(Optional ByVal SourceName As String = "N/A", Optional Project As String = "N/A")
		CSourceName = SourceName
		CProject = Project

	End Sub
	Public Shared Function SendError(ByVal Media As ErrorMediaType, ByVal Subject As String, ByVal Body As String, Optional ByVal ErrDescription As String = "N/A") As Boolean
		Dim NewError As New TSErrorStructure
		' Each listed media type also sets DisplayInTaskbar; an unlisted value leaves all four
		' flags False. SourceName is not set on this path.
		Select Case Media
			Case ErrorMediaType.Log
				NewError.LogOnDisk = True
				NewError.DisplayInTaskbar = True
			Case ErrorMediaType.Mail
				NewError.SendAsMail = True
				NewError.DisplayInTaskbar = True
			Case ErrorMediaType.ScreenOnly
				NewError.DisplayInTaskbar = True
			Case ErrorMediaType.SMS
				NewError.SendAsSMS = True
				NewError.DisplayInTaskbar = True
			Case ErrorMediaType.LogAndMail
				NewError.DisplayInTaskbar = True
				NewError.LogOnDisk = True
				NewError.SendAsMail = True
			Case ErrorMediaType.LogAndSMS
				NewError.DisplayInTaskbar = True
				NewError.LogOnDisk = True
				NewError.SendAsSMS = True
			Case ErrorMediaType.LogMailSMS
				NewError.DisplayInTaskbar = True
				NewError.LogOnDisk = True
				NewError.SendAsSMS = True
				NewError.SendAsMail = True
		End Select
		NewError.Subject = Subject
		NewError.Body = Body
		NewError.ErrorDescription = ErrDescription
		NewError.Time = Now
		Return SendError(NewError)

	End Function
	''' <summary>
	''' Returns True whenever Send completes; queue or send failures surface as exceptions instead.
	''' A reader needs an XmlMessageFormatter for this same structure type.
	''' </summary>
	Public Shared Function SendError(ByVal NewError As TSErrorStructure) As Boolean
		Using Q As MessageQueue = GetQ(".\private$\TSERRORQUE")
			Q.Formatter = New XmlMessageFormatter(New Type() {GetType(TSErrorStructure)})
			Q.Send(NewError)
		End Using
		Return True
	End Function
	Public Shared Function GetQ(ByVal queueName As String) As MessageQueue
		' Failures are rethrown with a message saying whether creating or opening failed, keeping
		' the cause as the inner exception.
		If Not MessageQueue.Exists(queueName) Then
			'  try to create the queue

			Try
				Return MessageQueue.Create(queueName)
			Catch except As Exception
				Throw New Exception("Error Creating Queue", except)
			End Try
		Else
			'  get the queue

			Try
				Return New MessageQueue(queueName)
			Catch except As Exception
				Throw New Exception("Error Getting Queue", except)
			End Try
		End If
	End Function

	Public Structure TSErrorStructure
		Dim SourceName As String
		Dim Time As Date
		Dim Subject As String
		Dim Body As String
		Dim ErrorDescription As String
		Dim SendAsSMS As Boolean
		Dim SendAsMail As Boolean
		Dim LogOnDisk As Boolean
		Dim DisplayInTaskbar As Boolean
	End Structure

End Class
