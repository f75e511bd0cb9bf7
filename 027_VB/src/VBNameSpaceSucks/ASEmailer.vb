' Sends an email described by a text file through the PPS-to-crew-briefing web service. The first
' three lines of the file give recipient, subject and sender, and the rest is the body. The
' machine name and a program name parsed from a "program:" label in the body go with the message.
' Nothing is sent when the recipient line is empty or missing.
Option Strict On
Option Explicit On

Namespace VBNameSpaceSucks
Public Class ASEmailer

   Public Sub Email(ByVal EmailFile As String)

      Dim sEmailBody As String = ""
      Dim sEmailTo As String = ""
      Dim sEmailSubject As String = ""
      Dim sEmailFrom As String = ""
      Using oEmailFile As New System.IO.StreamReader(EmailFile)

         ' If the file has fewer lines, ReadLine returns Nothing, and an empty recipient skips
         ' sending below.
         sEmailTo = oEmailFile.ReadLine()
         sEmailSubject = oEmailFile.ReadLine()
         sEmailFrom = oEmailFile.ReadLine()
         sEmailBody = oEmailFile.ReadToEnd()

         oEmailFile.Close()
      End Using

      Dim senderMachine = My.Computer.Name
      ' Parse the program name from the email body (according to the email body's format)
      Dim senderProgram As String = "Not specified"
      ' Any parsing error is swallowed, leaving the program name as "Not specified".
      Try
         Dim programLabel As String = "program:"
         Dim programIndex As Integer = sEmailBody.ToLower.IndexOf(programLabel)
         If programIndex >= 0 Then
            ' Skips the label plus one following character, assumed to be a space; "Program: Foo"
            ' followed by a line break yields "Foo".
            programIndex += programLabel.Length + 1

            ' The search runs on lowercased text, but the substring is taken from the original
            ' body, so the program name keeps its case.
            Dim programEndIndex As Integer = sEmailBody.ToLower.IndexOf(vbNewLine, programIndex)
            If programEndIndex >= 0 AndAlso programEndIndex > programIndex Then
               senderProgram = sEmailBody.Substring(programIndex, programEndIndex - programIndex).Trim()
               If senderProgram = "" Then senderProgram = "Not specified"
            End If
         End If
      Catch
      End Try

      If Not String.IsNullOrEmpty(sEmailTo) Then

         Try
            Dim username = SelnoTix.Legacy.PPS2CBSettings.Username(SelnoTix.Legacy.PPS2CBSettings.GetCurrentAccount())
            Dim password = SelnoTix.Legacy.PPS2CBSettings.Password(SelnoTix.Legacy.PPS2CBSettings.GetCurrentAccount())
            Using srv = SelnoTix.Foundation.ASWebServices.WebServiceFactoryFacade.GetPPSToCrewBriefingService()
               srv.SendEmailWithMachineAndAppName(username, password, sEmailTo, sEmailFrom, sEmailSubject, sEmailBody, senderMachine, senderProgram)
            End Using
         Catch ex As Exception
            ' Bare Throw rethrows the service error with its original stack trace.
            Throw
         End Try

      End If


   End Sub


End Class
End Namespace
