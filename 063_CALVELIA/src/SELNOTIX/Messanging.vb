' Sends notifications by two routes. SendMail builds a mail message and hands it to a fixed SMTP
' server. SendSMS sends nothing directly; it inserts a row into the SMS_MESSAGE table of the sms
' database with SENT set to 0. Both share the Safe flag: when it is true, any exception is
' swallowed and the caller gets no sign of failure; when false, it is rethrown.
Imports System.Data.SqlClient

Namespace SELNOTIX
Public Class Messanging

#Region " Class information "
    ' -------------------------------------------------------------------------------
    ' 
    ' Creation date : Derived from class CMessage.
    ' 
    ' -------------------------------------------------------------------------------
#End Region

#Region " Imports "
#End Region

#Region " Shared methods "
    ' -------------------------------------------------------------------------------
    ' Send mail message
    ' -------------------------------------------------------------------------------
    Public Shared Sub SendMail(ByVal EmailAddress As String, ByVal ReturnAddress As String, ByVal Subject As String, ByVal Body As String, Optional ByVal Safe As Boolean = False)
        Try
            ' Create new mail message
            Dim msg As New System.Web.Mail.MailMessage

            ' Fill the required information
            msg.From = ReturnAddress
            msg.To = EmailAddress
            msg.Subject = Subject
            msg.Body = Body

            ' Send the message
            System.Web.Mail.SmtpMail.SmtpServer = "smtp.mail.dk"
            ' SmtpServer is a shared setting, so it is assigned on every call before sending.
            System.Web.Mail.SmtpMail.Send(msg)

        Catch ex As Exception
            ' The True case is empty, so with Safe set the exception is simply discarded.
            Select Case Safe
                Case False
                    Throw ex
                Case True
            End Select
        End Try

    End Sub

    ' -------------------------------------------------------------------------------
    ' Send SMS message
    ' -------------------------------------------------------------------------------
    Public Shared Sub SendSMS(ByVal PhoneNumber As String, ByVal Text As String, Optional ByVal Safe As Boolean = False)

        ' The Using blocks dispose the command and connection even when the insert throws, before
        ' the Catch runs.
        Try
            'create the connection to the database
            Using cn As SqlConnection = CALVELIA.SELNOTIX.DataBase.SqlConnection(DataBases.sms)
            'Create sql objekt
            Using cmd As New SqlCommand("INSERT INTO SMS_MESSAGE ([USER],NUMBER,MESSAGE,SENT) VALUES ('AS-TECH-SUP',@NUMBER,@MESSAGE,0)", cn)
            ' Nothing values become empty strings so both parameters always carry a value.
            cmd.Parameters.AddWithValue("@NUMBER", If(PhoneNumber, ""))
            cmd.Parameters.AddWithValue("@MESSAGE", If(Text, ""))

            'run the query
            cmd.ExecuteNonQuery()
            End Using
            End Using

        Catch ex As Exception
            ' As in SendMail, Safe set to True discards the error, including a failure to connect.
            Select Case Safe
                Case False
                    Throw ex
                Case True
            End Select
        End Try

    End Sub
#End Region

End Class
End Namespace
