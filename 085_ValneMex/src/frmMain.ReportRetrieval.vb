' Answers a report request held in the form's xmlRequest document by looking up an ICAO code in
' the database and wrapping the outcome in a report XML element. It reads the request's report
' element, takes the lookup key from either an icao or a numeric dbOwner child, and queries
' through the shared sql object, creating it on first use from the fpcTo server list. The finished
' XML is either returned to the caller or, for unattended or print requests, written to the
' oew_queue row selected by SEQ, in which case only "True" or "False" is returned. The Takeoff
' button handler reruns the takeoff calculation and decides whether Done may be pressed.
Imports System.Text
Imports System.Xml

Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns the report XML, "True"/"False" after a queue write, or Nothing when fpcTo fails to
    ''' initialize or a queue write is due but SEQ is -1 or lower.
    ''' </summary>
    Public Function RetrieveReportIn() As String

        Dim sUnattended As String = String.Empty
        Dim xmlRequestParmsE As Xml.XmlElement = Nothing, sReportId As String = String.Empty

        Try
            ' fpcTo is created once and reused; after a failed initialization it is cleared, and
            ' Exit Try skips all report work, so the function returns Nothing.
            If fpcTo Is Nothing Then
                fpcTo = New EagleInteropServices()
                If fpcTo Is Nothing OrElse fpcTo.Initialized = False Then
                    MessageBox.Show(msgFpcInitFailed, "Initialization Failed!", MessageBoxButtons.OK, MessageBoxIcon.Hand)
                    fpcTo = Nothing
                    Exit Try
                End If
            End If
            Dim eErr As EagleInteropServices.ErrCodes = EagleInteropServices.ErrCodes.None
            Dim sErrMsg As String = String.Empty
            Dim sDBTail As String = String.Empty
            Dim sParam1 As String = String.Empty
            Dim sParam2 As String = String.Empty

            ' Only the first report element of the request is used; if there is none, the
            ' exception goes to the Catch block, which sees xmlRequestParmsE as Nothing.
            xmlRequestParmsE = CType(xmlRequest.GetElementsByTagName("report")(0), Xml.XmlElement)
            sReportId = xmlRequestParmsE.GetAttribute("id")
            sUnattended = xmlRequestParmsE.GetAttribute("unattended")
            ' The attribute test ignores case, while the machine-name test is an ordinal,
            ' case-sensitive match on lowercase "aim".
            If sUnattended.ToLower() = "true" OrElse Environment.MachineName.IndexOf("aim") <> -1 Then fpcTo.IsUnattended = True

            ' A missing acftType records BadParm but does not stop processing; the code and
            ' message decide the status built further down.
            If xmlRequestParmsE.GetElementsByTagName("acftType").Count > 0 Then
                sParam1 = xmlRequestParmsE.GetElementsByTagName("acftType")(0).InnerText
            Else
                dbg.Log(msgReportIdXmlError)
                sErrMsg = msgReportIdXmlError
                eErr = EagleInteropServices.ErrCodes.BadParm
            End If

            ' When both icao and dbOwner are present, icao wins and dbOwner is ignored.
            If xmlRequestParmsE.GetElementsByTagName("icao").Count > 0 _
                OrElse xmlRequestParmsE.GetElementsByTagName("dbOwner").Count > 0 Then
                If xmlRequestParmsE.GetElementsByTagName("icao").Count > 0 Then
                    sParam2 = xmlRequestParmsE.GetElementsByTagName("icao")(0).InnerText
                ElseIf xmlRequestParmsE.GetElementsByTagName("dbOwner").Count > 0 Then
                    sDBTail = xmlRequestParmsE.GetElementsByTagName("dbOwner")(0).InnerText
                Else
                    dbg.Log(msgReportIcao)
                    eErr = EagleInteropServices.ErrCodes.BadParm
                    sErrMsg = msgReportIcao
                End If
            End If

            ' sql is shared across calls and built only once, from fpcTo's DbServers list.
            If sql Is Nothing Then
                Dim lstDbServers As List(Of String)
                If Not fpcTo Is Nothing Then
                    lstDbServers = fpcTo.DbServers
                Else
                    lstDbServers = New List(Of String)()
                    lstDbServers.Add("")
                End If
                sql = New clsSql(lstDbServers)
            End If

            Dim sql1 As New StringBuilder()
            Dim strICAO As String = ""
            Dim lDbOwnerId As Long

            ' dbOwner is used only when it parses as an integer in the invariant culture: "42"
            ' gives 42, while "4.2" or "abc" skips this lookup. sParam2 is then empty as well, so
            ' no query runs and the status becomes BadParm.
            If sDBTail <> String.Empty AndAlso Long.TryParse(sDBTail, System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture, lDbOwnerId) Then
                sql1.AppendLine("")
                sql1.AppendLine("")
                sql1.AppendLine("select * from dbowners_active where dbOwnerId = " & lDbOwnerId.ToString(System.Globalization.CultureInfo.InvariantCulture) & " and active=1")
                sql1.AppendLine("")
                sql1.AppendLine("")
                sql1.AppendLine("" & Environment.MachineName & "")
                sql1.AppendLine("")
                sql1.AppendLine("")
                sql1.AppendLine("")
                sql1.AppendLine("")
                sql1.AppendLine("")
                sql1.AppendLine("")
                sql1.AppendLine("")
                sql1.AppendLine("")
                sql1.AppendLine("")
                sql1.AppendLine("")
                sql1.AppendLine("")
                ' Only the icao column of the first returned row is used; no rows or a Nothing
                ' table leaves strICAO empty.
                Dim dtbl As DataTable = sql.GetTable(sql1.ToString())
                If dtbl Is Nothing = False AndAlso dtbl.Rows.Count > 0 Then
                    strICAO = CStr(dtbl.Rows(0)("icao"))
                End If
            ElseIf sParam2 <> String.Empty Then
                ' Single quotes are doubled before concatenation, so an input such as O'Hare is
                ' embedded as O''Hare.
                sql1.AppendLine("" & sParam1.Replace("'", "''") & "" & Environment.MachineName & "" & sParam2.Replace("'", "''") & "")

                Dim dtbl As DataTable = sql.GetTable(sql1.ToString())
                If dtbl Is Nothing = False AndAlso dtbl.Rows.Count > 0 Then
                    strICAO = CStr(dtbl.Rows(0)("icao"))
                End If
            End If

            ' Build the report.
            Dim dbXmlDoc As New Xml.XmlDocument()
            Dim reportE As Xml.XmlElement = dbXmlDoc.CreateElement("report")
            Dim xmlA As Xml.XmlAttribute = dbXmlDoc.CreateAttribute("id")
            xmlA.InnerText = "userSettings"
            reportE.Attributes.Append(xmlA)
            ' Append replaces an attribute of the same name, so the final id is the request's id
            ' rather than "userSettings".
            xmlA = dbXmlDoc.CreateAttribute("id")
            xmlA.InnerText = xmlRequestParmsE.GetAttribute("id")
            reportE.Attributes.Append(xmlA)

            Dim xmlParm As XmlElement = Nothing

            ' Status is "BadParm" when no ICAO was found, "Success" with dbOwner and ICAO content
            ' when one was, or the numeric error code when a parameter was missing.
            If eErr = EagleInteropServices.ErrCodes.None Then
                xmlParm = Nothing
                If strICAO = String.Empty Then
                    xmlA = dbXmlDoc.CreateAttribute("status")
                    xmlA.InnerText = "BadParm"
                    reportE.Attributes.Append(xmlA)
                    xmlParm = dbXmlDoc.CreateElement("summary")
                    reportE.AppendChild(xmlParm)
                Else
                    xmlA = dbXmlDoc.CreateAttribute("status")
                    xmlA.InnerText = "Success"
                    reportE.Attributes.Append(xmlA)

                    xmlParm = dbXmlDoc.CreateElement("summary")
                    reportE.AppendChild(xmlParm)

                    Dim xmlLocalName As XmlElement = dbXmlDoc.CreateElement("dbOwner")
                    ' On the icao path sDBTail was never set, so this element is empty.
                    xmlLocalName.InnerText = sDBTail
                    reportE.AppendChild(xmlLocalName)

                    ' The CDATA text set at creation is replaced at once by the ICAO code.
                    Dim myNewCdata As XmlCDataSection = dbXmlDoc.CreateCDataSection("details")
                    myNewCdata.InnerText = strICAO
                    reportE.AppendChild(myNewCdata)
                End If
            Else
                xmlA = dbXmlDoc.CreateAttribute("status")
                xmlA.InnerText = CStr(eErr)
                reportE.Attributes.Append(xmlA)
                Dim xParm As XmlElement = dbXmlDoc.CreateElement("summary")
                ' Falls back to msgGetPerfError when no specific message was recorded.
                If sErrMsg <> String.Empty Then
                    xParm.InnerText = sErrMsg
                Else
                    xParm.InnerText = msgGetPerfError
                End If
                reportE.AppendChild(xParm)
            End If
            dbXmlDoc.AppendChild(reportE)
            dbg.Log(dbXmlDoc.OuterXml)

            ' reportType is compared case-insensitively, so "PrintRequest" also routes the result
            ' to the queue.
            If (sUnattended.ToLower() = "true" OrElse (Not xmlRequestParmsE Is Nothing AndAlso xmlRequestParmsE.GetAttribute("reportType").ToLower() = "printrequest")) Then

                If SEQ > -1 Then
                    ' Success requires exactly one updated row; the XML has its quotes doubled so
                    ' it fits inside the SQL string literal.
                    If sql.RunCommand("Update oew_queue set result = '" & dbXmlDoc.OuterXml.Replace("'", "''") & "', ResultComputerHost='" & Environment.MachineName & "' where SEQ=" & SEQ) = 1 Then
                        dbg.Log(msg_OewStatusUpdated)
                        Return CStr(True)
                    End If
                    dbg.Log(msg_OewStatusNotUpdated)
                    dbg.Log(sql.LastError)
                    Return CStr(False)
                End If

            Else
                ' Interactive requests receive the XML directly, and nothing is written to the
                ' queue.
                Return dbXmlDoc.OuterXml
            End If

        Catch ex As Exception

            dbg.Log("End Session ")
            dbg.Log(ex.Message)
            ' Any exception reports the BadParm code with empty error and message. The
            ' timestamp is UTC to the second, with no zone suffix.
            Dim sEndSessionReport As String = "<report id =""" & System.Security.SecurityElement.Escape(sReportId) & """ status=""" & CInt(EagleInteropServices.ErrCodes.BadParm) & """ error="""" message="""" timestamp=""" & DateTime.UtcNow.ToString("yyyy-MM-ddTHH:mm:ss") & """></report>"
            ' sUnattended is still empty if the exception came before it was read, and the null
            ' check covers a missing report element, so routing uses only what was parsed before
            ' the failure.
            If sUnattended.ToLower() = "true" OrElse (Not xmlRequestParmsE Is Nothing AndAlso xmlRequestParmsE.GetAttribute("reportType").ToLower() = "printrequest") Then

                If SEQ > -1 Then
                    ' Uses the same queue update as the success path, with the fallback report in
                    ' place of the built XML.
                    If sql.RunCommand("Update oew_queue set result = '" & sEndSessionReport.Replace("'", "''") & "', ResultComputerHost='" & Environment.MachineName & "' where SEQ=" & SEQ) = 1 Then
                        dbg.Log(msg_OewStatusUpdated)
                        Return CStr(True)
                    Else
                        dbg.Log(msg_OewStatusNotUpdated)
                        dbg.Log(sql.LastError)
                        Return CStr(False)
                    End If

                End If
            Else
                ' The fallback report carries the escaped request id, so a quote in the id cannot
                ' break the attribute.
                Return sEndSessionReport
            End If

        End Try

    End Function

    Public Function GetOewDataIn() As Boolean

        Try


        Catch ex As Exception

        End Try

    End Function


    Public Function ARIn() As Boolean

        Try


        Catch ex As Exception

        End Try

    End Function

    Private Sub btnTakeoff_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTakeoff.Click
        Try
            ' Done is enabled after a successful takeoff calculation unless landing is also
            ' required and not yet satisfied.
            If CalcTakeoff(EagleInteropServices.FormModes.Show) Then
                If Me.AcceptanceRequirement = AcceptanceRequirements.TakeoffAndLanding Then
                    ' Landing counts as satisfied by an earlier successful landing, a numeric
                    ' limit in txtLimitMrlw, or a disabled Landing button.
                    If Me.bSuccessfulLanding OrElse IsNumeric(txtLimitMrlw.Text) OrElse btnLanding.Enabled = False Then
                        btnDone.Enabled = True
                    Else
                        btnDone.Enabled = False
                    End If
                Else
                    btnDone.Enabled = True
                End If
            Else
                ' A failed calculation disables Done only while btnTakeoff.Tag is Nothing;
                ' otherwise Done keeps its current state.
                If btnTakeoff.Tag Is Nothing AndAlso Me.AcceptanceRequirement = AcceptanceRequirements.TakeoffAndLanding Then
                    btnDone.Enabled = False
                End If
            End If
        Catch ex As Exception
            dbg.Log("btnTakeoff_Click(sender As System.Object, e " & _
              "As System.EventArgs) Handles btnTakeoff.Click")
            dbg.Log(ex.Message)
            MessageBox.Show(msgPerfCalcFailed, msgFail, MessageBoxButtons.OK, MessageBoxIcon.Hand)
        Finally
            ' Runs whether the calculation succeeded, failed or threw, restoring the window and
            ' bringing it forward; TopMost is set only when the form is not standalone.
            WindowState = FormWindowState.Normal
            If IsStandAlone = False Then Me.TopMost = True

            Me.BringToFront()
            Me.Activate()
        End Try

    End Sub

End Class
