' Formats service messages and writes them to a log. ProcessInfo and ProcessError build a block
' made of a newline, the message, another newline and "Details: " followed by the details, then
' pass it to the given logger at Info or CriticalError level. When no logger is passed, nothing is
' written.
Imports System.Text
Imports SelnoTix.Utility.ASErrorHandling

Public Class CGroupUploadInfoController
#Region " Fields "
    Private m_logFilePath As String
#End Region
#Region " Properties "
    Friend Property LogFilePath As String
        Get
            Return m_logFilePath
        End Get
        Set(value As String)

            m_logFilePath = value
            ' Each assignment reconfigures ASLogManager to write all levels to this file using the
            ' given line pattern.
            ASLogManager.Instance.UseFileLog(m_logFilePath, "All", "%date{dd-MM-yy HH:mm:ss} %-5level %logger [%thread] - %message%newline")
        End Set
    End Property
#End Region

#Region " Friend Subs "

    Friend Sub ProcessError(message As String, details As String, Optional logger As ASLog = Nothing, Optional ex As Exception = Nothing)
        WriteError(message, details, logger, ex)
    End Sub

    Friend Sub ProcessInfo(message As String, details As String, Optional logger As ASLog = Nothing)
        WriteInfo(message, details, logger)
    End Sub
#End Region

#Region " Private Subs "
    ''' <summary>
    ''' For example, the message "A1 failed" with details "see log" produces a newline, "A1 failed",
    ''' a newline and "Details: see log". When an exception is present it is passed along with the
    ''' text.
    ''' </summary>
    Private Sub WriteError(message As String, details As String, logger As ASLog, ex As Exception)

        Dim stringBuilder As New StringBuilder
        stringBuilder.Append(vbNewLine)
        stringBuilder.Append(message)
        stringBuilder.Append(vbNewLine)
        stringBuilder.Append("Details: ")
        stringBuilder.Append(details)

        If logger Is Nothing Then
            Exit Sub
        End If

        If Not ex Is Nothing Then
            logger.CriticalError(stringBuilder.ToString(), ex)
        Else
            logger.CriticalError(stringBuilder.ToString())
        End If

    End Sub

    Private Sub WriteInfo(message As String, details As String, logger As ASLog)

        Dim stringBuilder As New StringBuilder
        stringBuilder.Append(vbNewLine)
        stringBuilder.Append(message)
        stringBuilder.Append(vbNewLine)
        stringBuilder.Append("Details: ")
        stringBuilder.Append(details)

        If logger IsNot Nothing Then
            logger.Info(stringBuilder.ToString())
        End If

    End Sub
#End Region

End Class
