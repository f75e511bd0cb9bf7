' Builds the XML reply for a release-sent-in request. It reads the tag element from the shared
' request document and makes sure the interop object and SQL helper exist. It then runs the
' ReleaseSentIn stored procedure with the tag-valid text and the destination serial, and wraps the
' outcome in a ret element carrying result, time and message. When the machine attribute selects
' both machines or the command is a change-status one, the reply is written to the syslog table
' instead of being returned, provided SEQ is not negative. Any exception yields a hand-built
' system-error reply that follows the same routing.
Imports System.Runtime.InteropServices
Imports System.Security.Permissions
Imports System.Security.Principal
Imports System.Runtime.CompilerServices
Imports AdEaglERInterop
Imports System.Xml
Imports Microsoft.Win32

Imports AdEagleInterop
Imports System.Net.Sockets
Imports System.Data.SqlClient

Partial Friend Class frmMain
    Inherits Form

    ''' <summary>Create XML  return doc containing TAG and result of SENDTAGIN request.</summary>
    ''' <returns>String containing XML return doc</returns>
    Function ReleaseSentIn() As String
        ' Declared outside the Try so the exception handler can still use whatever was read before
        ' a failure.
        Dim strMachine As String = String.Empty
        Dim xePdtg As XmlElement = Nothing
        Dim strTid As String = String.Empty

        Try
            ' fpcTo lives on the form and is reused across calls; it is created only on first use
            ' and set back to Nothing if initialization fails, so a later call tries again.
            If fpcTo Is Nothing Then
                fpcTo = New EagleInteropServices
                If fpcTo Is Nothing OrElse fpcTo.Initialized = False Then
                    MessageBox.Show(My.Resources.ActiveMQ_Error, My.Resources.Eagle_init_fail_title, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    fpcTo = Nothing
                    Return Nothing
                End If
            End If
            fpcTo.Clear()
            Dim iErr As EagleInteropServices.ErrCodes = EagleInteropServices.ErrCodes.None
            Dim strError As String = String.Empty
            Dim strTagValid As String
            Dim strSerialTo As String
            Dim aryDbServers As List(Of String)

            ' Only the first tag element is used. If the request has none, the list indexer yields
            ' Nothing and the attribute read below throws, which sends control to the Catch block.
            xePdtg = CType(xmlRequest.GetElementsByTagName(clsXml.TAG)(0), XmlElement)
            strTid = xePdtg.GetAttribute(clsXml.ATTR_TID)
            strMachine = xePdtg.GetAttribute(clsXml.ATTR_MACHINE)

            ' Unattended mode is switched on when the request targets both machines or when the
            ' local machine name contains the first machine marker. The request value is
            ' lowercased before comparing, but the machine-name check is case-sensitive.
            If strMachine.ToLower = clsXml.VAL_MACHINE_BOTH OrElse Environment.MachineName.IndexOf(clsXml.VAL_MACHINE1) <> -1 Then
                dbg.Log(clsXml.LOG_ENTER_UNATTENDED)
                fpcTo.IsUnattended = True
            End If

            ' A missing field does not stop processing: the code and message are recorded and
            ' later checks still run. If both fields are absent, the serial message, set last, is
            ' the one reported.
            If xmlRequest.GetElementsByTagName(EagleInteropServices.FLD_TAG_VALID).Count > 0 Then
                strTagValid = xmlRequest.GetElementsByTagName(EagleInteropServices.FLD_TAG_VALID)(0).InnerText
            Else
                dbg.Log(EagleInteropServices.LOG_NO_TAG_VALID_FLAG)
                strError = EagleInteropServices.LOG_NO_TAG_VALID_FLAG
                iErr = EagleInteropServices.ErrCodes.BadParm
            End If
            If xmlRequest.GetElementsByTagName(clsXml.FLD_SERIAL_TO).Count > 0 Then
                strSerialTo = xmlRequest.GetElementsByTagName(clsXml.FLD_SERIAL_TO)(0).InnerText
            Else
                dbg.Log(clsXml.LOG_NO_SERIAL_TO)
                iErr = EagleInteropServices.ErrCodes.BadParm
                strError = clsXml.LOG_NO_SERIAL_TO
            End If
            ' The SQL helper is created once and kept; its server list comes from the interop
            ' object, with a single default server as the fallback.
            If sql Is Nothing Then
                If fpcTo Is Nothing = False Then
                    aryDbServers = fpcTo.DbServers
                Else
                    aryDbServers = New List(Of String)
                    aryDbServers.Add(clsSvcCfg.VAL_DB_DEFAULT)
                End If
                sql = New clsSql(aryDbServers)
            End If
            Dim lngSerialTo As Long
            ' The serial goes into the statement only after it parses as a Long, and single quotes
            ' in the tag text are doubled. A serial such as 12a fails to parse, so the procedure
            ' never runs. A parse failure or a command result below 1 is reported as a system
            ' error, overwriting any earlier BadParm.
            If Not Long.TryParse(strSerialTo, lngSerialTo) OrElse sql.RunCommand("EXEC [" + clsSql.DB_PULSAR + "].[dbo].[ReleaseSentIn] '" + If(strTagValid, String.Empty).Replace("'", "''") + "', " _
                + strSerialTo + ", " + clsSql.OP_SP_EXIT) < 1 Then
                dbg.Log("Create XML - release sent-in DB error.")
                dbg.Log(sql.LastError)
                iErr = EagleInteropServices.ErrCodes.System
                strError = "Internal error executing stored procedure/function."
            End If

            Dim xd As New XmlDocument
            Dim xeR As XmlElement
            Dim xeMsg As XmlElement
            Dim xaTid As XmlAttribute

            Dim xaFpc As XmlAttribute
            ' The ret element carries the command name and echoes the request's TID value.
            xeR = xd.CreateElement(clsXml.RET)
            xaTid = xd.CreateAttribute(clsXml.ATTR_ATTRIB)
            xaTid.InnerText = clsXml.CMD_RELEASE_SENTIN
            xeR.Attributes.Append(xaTid)
            xaFpc = xd.CreateAttribute(clsXml.ATTR_TID)
            xaFpc.InnerText = xePdtg.GetAttribute(clsXml.ATTR_TID)
            xeR.Attributes.Append(xaFpc)

            ' On success, result holds the OK value and msg stays empty. Otherwise, result holds
            ' the numeric error code and msg holds the recorded text, or a generic failure text if
            ' none was set. Both branches stamp the time in UTC.
            If iErr = EagleInteropServices.ErrCodes.None Then
                xaTid = xd.CreateAttribute(clsXml.ATTR_RESULT)
                xaTid.InnerText = clsXml.VAL_RESULT_OK
                xeR.Attributes.Append(xaTid)
                xaTid = xd.CreateAttribute(clsXml.ATTR_LOCALTIME)
                xaTid.InnerText = DateTime.UtcNow.ToString(clsXml.FMT_DATE_TIME)
                xeR.Attributes.Append(xaTid)
                xeMsg = xd.CreateElement(clsXml.MSG)
                xeR.AppendChild(xeMsg)
            Else
                xaTid = xd.CreateAttribute(clsXml.ATTR_RESULT)
                xaTid.InnerText = iErr
                xeR.Attributes.Append(xaTid)
                xaTid = xd.CreateAttribute(clsXml.ATTR_LOCALTIME)
                xaTid.InnerText = DateTime.UtcNow.ToString(clsXml.FMT_DATE_TIME)
                xeR.Attributes.Append(xaTid)
                xeMsg = xd.CreateElement(clsXml.MSG)
                If strError <> String.Empty Then
                    xeMsg.InnerText = strError
                Else
                    xeMsg.InnerText = clsXml.LOG_FAIL_RELEASE_SENTIN
                End If
                xeR.AppendChild(xeMsg)
            End If
            xd.AppendChild(xeR)

            dbg.Log(xd.OuterXml)
            ' For routed replies, the machine name goes into the date column and SEQ into version,
            ' and the function returns the insert outcome rather than the XML.
            If strMachine.ToLower = clsXml.VAL_MACHINE_BOTH OrElse _
                (xePdtg IsNot Nothing AndAlso xePdtg.GetAttribute(clsXml.ATTR_CMD).ToLower = clsXml.VAL_CHANGE_STATUS) Then
                If SEQ > -1 Then
                    If sql.RunCommand("INSERT INTO [" + clsSql.DB_FPCLIENT + "].[dbo].[syslog] (log, date, version) VALUES('" + xd.OuterXml.Replace("'", "''") + "', '" + Environment.MachineName + "', " + CStr(SEQ)) = 1 Then
                        dbg.Log("Log sys returnXML sucess.")
                        Return True
                    Else
                        dbg.Log("INSERT fail.")
                        dbg.Log(sql.LastError)
                        Return False
                    End If
                End If
            Else
                Return xd.OuterXml
            End If

            Return False
        Catch ex As Exception
            dbg.Log("Create XML return doc case exception.")
            dbg.Log(ex.Message)
            ' Built as a literal string so a reply can still be produced when the XmlDocument path
            ' has failed; only the TID is escaped, since it comes from the request.
            Dim strReturnXMLMsg As String = "<ret attrib=" & """" & clsXml.CMD_RELEASE_SENTIN & """" _
                & " jobid=" & """" & System.Security.SecurityElement.Escape(strTid) & """" _
                & " result=" & """" & clsXml.VAL_RESULT_SYS & """" _
                & " localtime=" & """" & DateTime.UtcNow.ToString(clsXml.FMT_DATE_TIME) & """>" _
                & "<msg>" & clsXml.VAL_MSG_FAIL_UNKNOWN_EXCEPTION & "</msg></ret>"

            ' xePdtg is tested for Nothing because the exception may have occurred before the tag
            ' element was read.
            If strMachine.ToLower = clsXml.VAL_MACHINE_BOTH OrElse _
                (xePdtg IsNot Nothing AndAlso xePdtg.GetAttribute(clsXml.ATTR_CMD).ToLower = clsXml.VAL_CHANGE_STATUS) Then
                If SEQ > -1 Then
                    If sql.RunCommand("INSERT INTO [" + clsSql.DB_FPCLIENT + "].[dbo].[syslog] (log, date, version) VALUES('" + strReturnXMLMsg.Replace("'", "''") + "', '" + Environment.MachineName + "', " + CStr(SEQ)) = 1 Then
                        dbg.Log("Log sys returnXML sucess.")
                        Return True
                    Else
                        dbg.Log("INSERT fail.")
                        dbg.Log(sql.LastError)
                        Return False
                    End If
                End If
            Else
                Return strReturnXMLMsg
            End If

            ' Reached only when routing applies but SEQ is negative, so nothing was logged.
            Return Nothing
        End Try
    End Function
End Class
