' Builds the XML reply to an init request taken from the shared basMain.xmlRequest document,
' judging its lane and downstream attributes. Success needs a lane, a numeric downstream and a
' downstream of 7 or more; any other mix picks one of four error statuses with a matching
' description. The reply is logged, and the shared sql connection is created on first use. A lane
' of "hardware" stores the reply in the history table, and the caller gets the outcome of that
' write rather than the XML. Any exception yields an empty string.
Imports System.Xml

Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form

#Region "FP DB"
    Function InitIn() As String
        Try
            ' With no INIT element the indexer gives Nothing, so GetAttribute below throws and the
            ' catch returns an empty string.
            Dim xmlInitRequest As XmlElement = basMain.xmlRequest.GetElementsByTagName(TAGS.INIT)(0)
            Dim hasLane As Boolean = False
            Dim hardwareIn As Boolean = False
            Dim hardwareDown As Boolean = False
            Dim laneStringIn As String = String.Empty
            If xmlInitRequest.GetAttribute(TAGS.LANE) <> String.Empty Then laneStringIn = xmlInitRequest.GetAttribute(TAGS.LANE) : hasLane = True Else dbg.Log("xml Request with out ""lane"" attribute.")
            If xmlInitRequest.GetAttribute(TAGS.DOWNSTREAM) <> String.Empty Then
                If IsNumeric(xmlInitRequest.GetAttribute(TAGS.DOWNSTREAM)) Then
                    hardwareIn = True
                    ' A downstream such as "3" marks the hardware as down, while "7" or above
                    ' counts as up.
                    If CInt(xmlInitRequest.GetAttribute(TAGS.DOWNSTREAM)) < 7 Then
                        hardwareDown = True
                    End If
                End If
            Else : dbg.Log("xml Request with out ""downstream"" attribute.")
            End If

            Dim xmlResponseString As XmlDocument = New XmlDocument
            Dim docElement As XmlElement = xmlResponseString.CreateElement(TAGS.INIT_RESPONSE)
            Dim docAttribute As XmlAttribute

            Dim docElementChild As XmlElement
            If hasLane AndAlso hardwareIn AndAlso Not hardwareDown Then
                docAttribute = xmlResponseString.CreateAttribute(ATTS.STATUS)
                docAttribute.InnerText = VALUES.PROCESSED
                docElement.Attributes.Append(docAttribute)
                docElementChild = xmlResponseString.CreateElement(TAGS.STATUS_DESCRIPTION)
                ' On success the status description element is added empty.
                docElement.AppendChild(docElementChild)
            Else
                docAttribute = xmlResponseString.CreateAttribute(ATTS.STATUS)
                ' Order matters. With no lane and a numeric downstream, the status is incomplete
                ' data. With a lane and no numeric downstream, it is invalid data. With neither,
                ' it is data error. With a lane and downstream "3", it is database error.
                If Not hasLane AndAlso hardwareIn Then
                    docAttribute.InnerText = VALUES.INCOMPLETE_DATA
                ElseIf hasLane AndAlso Not hardwareIn Then
                    docAttribute.InnerText = VALUES.INVALID_DATA
                ElseIf Not hardwareDown Then
                    docAttribute.InnerText = VALUES.DATA_ERROR
                Else
                    docAttribute.InnerText = VALUES.DATABASE_ERROR
                End If
                docElement.Attributes.Append(docAttribute)
                docElementChild = xmlResponseString.CreateElement(TAGS.STATUS_DESCRIPTION)
                Select Case docAttribute.InnerText
                    Case VALUES.INCOMPLETE_DATA
                        docElementChild.InnerText = VALUES.DESC_INCOMPLETE_DATA
                    Case VALUES.INVALID_DATA
                        docElementChild.InnerText = VALUES.DESC_INVALID_DATA
                    Case VALUES.DATA_ERROR
                        docElementChild.InnerText = VALUES.DESC_DATA_ERROR
                    Case VALUES.DATABASE_ERROR
                        docElementChild.InnerText = VALUES.DESC_DATABASE_ERROR
                    Case Else
                        docElementChild.InnerText = VALUES.DESC_UNKNOWN_ERROR
                End Select
                docElement.AppendChild(docElementChild)
            End If

            xmlResponseString.AppendChild(docElement)
            dbg.Log(xmlResponseString.OuterXml)


            ' sql is a shared field, so the server list is read only once. Without fpcTo it falls
            ' back to localhost alone.
            If sql Is Nothing Then
                Dim dbServers As List(Of String)
                If Not fpcTo Is Nothing Then
                    dbServers = fpcTo.DbServers
                Else
                    dbServers = New List(Of String)
                    dbServers.Add("localhost") 'hard coded due to config health
                End If
                sql = New clsSql(dbServers)
            End If
            ' laneStringIn stays empty when the attribute is missing, so this test is then simply
            ' false.
            If laneStringIn.ToLower() = "hardware" Then
                ' A negative SEQ skips the write entirely and reports failure.
                If SEQ > -1 Then
                    ' Single quotes are doubled so the XML and machine name stay inside their SQL
                    ' literals. Only an affected-row count of exactly 1 counts as success.
                    If sql.RunCommand("Replace into tbXMLReportHistory Set XMLString='" & xmlResponseString.OuterXml.Replace("'", "''") & _
                        "', POSID='" & Environment.MachineName.Replace("'", "''") & "', Seq=" & SEQ) = 1 Then
                        dbg.Log("tbXMLReportHistory Replace Command Successful")
                        Return True
                    Else
                        dbg.Log("tbXMLReportHistory Replace Command Failed")
                        dbg.Log(sql.LastError)
                        Return False
                    End If
                Else
                    Return False
                End If
            End If


            ' Lanes other than "hardware" get the response XML itself.
            Return xmlResponseString.OuterXml
        Catch ex As Exception
            ' Logs reaching the handler, then the exception text, before answering with an empty
            ' string.
            dbg.Log("successfully created catch")
            dbg.Log(ex.Message)
            Return String.Empty
        End Try

    End Function
#End Region

End Class
