' Validates an enroute calculation request held in the form-level xmlRequest document, copies the
' accepted values onto the shared fpcEr service object, and runs the non-interactive enroute
' calculation only when validation found nothing. Problems are gathered in three lists (missing
' required, invalid values, other errors) instead of stopping at the first one, so a single reply
' can report all of them. The outcome becomes a small "data" XML document whose mmserpcRetVal
' attribute is 0 on success and otherwise a service error code or -1. For save or calculate
' requests that document is written to the database through sql when SEQ is not negative; for any
' other request the XML text is returned, and exceptions follow the same split with an alert
' message in place of the reply.
Imports ValneMex.basUDP
Imports System.Xml
Imports System.Runtime.InteropServices
Imports System.Reflection

Imports log4net
Imports log4net.Config

Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Returns the reply XML, or the alert text after an exception, for requests that are neither
    ''' "save" nor "calculate"; returns String.Empty when the enroute service cannot be initialized.
    ''' </summary>
    Function EParmsIn_13() As String


        Dim action As String = String.Empty
        Dim xlSub As XmlElement = Nothing
        Dim rolIn As String = String.Empty

        Dim st As String
        Dim el As XmlElement
        Dim co As EaglERInteropServices.ErrCodes
        Dim elReply As XmlElement
        Dim lstErrors As List(Of String)
        Dim algnType As String
        Dim xlRunSpecs As XmlElement
        Dim lngLoop1 As Integer
        Dim elUApts As XmlElement
        Dim blnFound As Boolean
        Dim intInt As Integer
        Dim elOptionCodes As XmlElement
        Dim xlAtt As XmlAttribute
        Dim lSTC As Long

        Dim lstMissingRequired As List(Of String)
        Dim lstInvalidVal As List(Of String)

        Dim azId As String
        Dim reqAct As String

        Dim xmlOut As XmlDocument
        Dim elOut As XmlElement


        Dim sqlCmd As String

        Dim servers As List(Of String)

        Dim xlResponse As XmlElement
        Dim xlOptions As XmlElement

        Dim user As String
        Dim flightNum As String
        Dim eateor30 As String

        Try
            reqAct = String.Empty
            eateor30 = String.Empty
            azId = String.Empty
            user = String.Empty
            flightNum = String.Empty
            lstMissingRequired = New List(Of String)
            lstInvalidVal = New List(Of String)
            lstErrors = New List(Of String)

            ' fpcEr is created on first use and reused by later calls; if it does not report
            ' Initialized it is set back to Nothing so the next call tries to build it again.
            If fpcEr Is Nothing Then
                fpcEr = New EaglERInteropServices
                If fpcEr Is Nothing OrElse Not fpcEr.Initialized Then
                    MessageBox.Show("The enroute service could not be initialized.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    fpcEr = Nothing
                    Return String.Empty
                End If
            End If

            ' Because fpcEr outlives a single request, its state and the success flag are reset
            ' here so nothing from the previous request leaks into this reply.
            fpcEr.Clear()


            bSuccessfulEnroute = False
            fpcEr.ErrorMessage = String.Empty

            ' Only the first params element is read. If there is none, the indexer yields Nothing
            ' and the GetAttribute call below throws, which ends in the Catch block with xlSub
            ' still Nothing.
            xlSub = DirectCast(xmlRequest.GetElementsByTagName("params")(0), XmlElement)


            ' GetAttribute returns an empty string for a missing attribute, so absent attributes
            ' reach the checks below as empty strings rather than Nothing.
            reqAct = xlSub.GetAttribute("reqAction")

            rolIn = xlSub.GetAttribute("rolId")

            eateor30 = xlSub.GetAttribute("eateor30")

            azId = xlSub.GetAttribute("azId")

            user = xlSub.GetAttribute("user")
            flightNum = xlSub.GetAttribute("flightNum")
            action = xlSub.GetAttribute("action")
            If rolIn = String.Empty Then
                dbg.Log("Invalid request. No rolId")
                lstErrors.Add("Invalid request. No rolId")
            End If

            ' eateor30 must be numeric and equal to 0 or 1. For example "2" adds "Invalid value in
            ' eateor30 attribute" to lstErrors, while "abc" adds just "eateor30".
            If IsNumeric(eateor30) Then
                lSTC = CType(eateor30, Long)
                Select Case lSTC
                    Case 0, 1
                        'fall through
                    Case Else
                        dbg.Log("Invalid value in eateor30 attribute")
                        lstErrors.Add("Invalid value in eateor30 attribute")
                End Select
            Else
                dbg.Log("Invalid eateor30 attribute value")
                lstErrors.Add("eateor30")
            End If

            ' Each required element below is taken from its first occurrence anywhere in the
            ' request; when it is absent, its name goes to lstMissingRequired, which is later
            ' joined into the reply text.
            If xmlRequest.GetElementsByTagName("atcCode").Count > 0 Then
                fpcEr.AtcCode = xmlRequest.GetElementsByTagName("atcCode")(0).InnerText
            Else
                dbg.Log("Invalid Request. No atcCode tag")
                lstMissingRequired.Add("atcCode")
            End If

            ' system is optional and is only set when its text is not blank; it is stored in upper
            ' case.
            If xmlRequest.GetElementsByTagName("system").Count > 0 AndAlso xmlRequest.GetElementsByTagName("system")(0).InnerText.Trim() <> String.Empty Then
                fpcEr.System = xmlRequest.GetElementsByTagName("system")(0).InnerText.ToUpper
            End If

            If xmlRequest.GetElementsByTagName("userName").Count > 0 Then
                fpcEr.Username = xmlRequest.GetElementsByTagName("userName")(0).InnerText
            End If


            ' The flightNum element, trimmed, is what the service receives; the flightNum
            ' attribute read from params above is a separate value.
            If xmlRequest.GetElementsByTagName("flightNum").Count > 0 Then
                fpcEr.FlightNum = xmlRequest.GetElementsByTagName("flightNum")(0).InnerText.Trim
            Else
                dbg.Log("Invalid request. No flightNum")
                lstMissingRequired.Add("flightNum")
            End If

            'SDD
            If xmlRequest.GetElementsByTagName("sdd").Count > 0 Then
                fpcEr.SDD = xmlRequest.GetElementsByTagName("sdd")(0).InnerText
            Else
                dbg.Log("Invalid request. No sdd")
                lstMissingRequired.Add("sdd")
            End If


            'STD
            If xmlRequest.GetElementsByTagName("std").Count > 0 Then
                ' std is converted with CType, so non-numeric text throws and lands in the Catch
                ' block instead of being listed as an invalid value.
                fpcEr.STD = CType(xmlRequest.GetElementsByTagName("std")(0).InnerText, Integer)
            Else
                dbg.Log("Invalid request. No std")
                lstMissingRequired.Add("std")
            End If

            'AP orig code
            If xmlRequest.GetElementsByTagName("apCodeOrigin").Count > 0 Then
                fpcEr.ApCodeOrigin = xmlRequest.GetElementsByTagName("apCodeOrigin")(0).InnerText.Trim
            Else
                dbg.Log("Invalid request. No APCodeOrigin")
                lstMissingRequired.Add("apCodeOrigin")
            End If

            'AP destination
            If xmlRequest.GetElementsByTagName("apCodeDest").Count > 0 Then
                fpcEr.ApCodeDest = xmlRequest.GetElementsByTagName("apCodeDest")(0).InnerText.Trim
            Else
                dbg.Log("Invalid request. No APCodeDest")
                lstMissingRequired.Add("apCodeDest")
            End If


            If xmlRequest.GetElementsByTagName("aircraftID").Count > 0 Then
                fpcEr.AircraftID = xmlRequest.GetElementsByTagName("aircraftID")(0).InnerText.Trim
            Else
                dbg.Log("Invalid request. No AircraftID")
                lstMissingRequired.Add("aircraftID")
            End If

            ' Unlike the airport codes and aircraft ID, aircraftType and engineType are passed on
            ' untrimmed.
            If xmlRequest.GetElementsByTagName("aircraftType").Count > 0 Then
                fpcEr.AircraftType = xmlRequest.GetElementsByTagName("aircraftType")(0).InnerText
            Else
                dbg.Log("Invalid request. No AircraftType")
                lstMissingRequired.Add("aircraftType")
            End If

            If xmlRequest.GetElementsByTagName("engineType").Count > 0 Then
                fpcEr.EngineType = xmlRequest.GetElementsByTagName("engineType")(0).InnerText
            Else
                dbg.Log("Invalid request. No EngineType")
                lstMissingRequired.Add("engineType")
            End If


            'MEL/CDLs
            Dim lstMelCdls As New ArrayList

            ' Items are accepted from both melCdls and mel_cdls and appended to one list, melCdls
            ' items first. Blank items are skipped, but kept items are stored with their original
            ' untrimmed text, and the same item appearing in both is added twice.
            If xmlRequest.GetElementsByTagName("melCdls").Count > 0 Then
                elReply = DirectCast(xmlRequest.GetElementsByTagName("melCdls")(0), XmlElement)
                For intInt = 0 To elReply.GetElementsByTagName("item").Count - 1
                    If elReply.GetElementsByTagName("item")(intInt).InnerText.Trim <> String.Empty Then 'at least one of them is just a line return and spaces...don't include these.
                        lstMelCdls.Add(elReply.GetElementsByTagName("item")(intInt).InnerText)
                    End If

                Next
            End If

            If xmlRequest.GetElementsByTagName("mel_cdls").Count > 0 Then
                elReply = DirectCast(xmlRequest.GetElementsByTagName("mel_cdls")(0), XmlElement)
                For intInt = 0 To elReply.GetElementsByTagName("item").Count - 1
                    If elReply.GetElementsByTagName("item")(intInt).InnerText.Trim <> String.Empty Then 'at least one of them is just a line return and spaces...don't include these.
                        lstMelCdls.Add(elReply.GetElementsByTagName("item")(intInt).InnerText)
                    End If

                Next
            End If


            Dim xlBasis As XmlElement = Nothing

            ' algnType names the parameter block in use and becomes the prefix of validation
            ' messages, e.g. "Error in calcEarParams: calcMethod".
            algnType = "fpcParms"

            ' A numeric azId below 8 selects the fpcParms block and 8 or more selects
            ' calcEarParams; e.g. azId "12" reads calcEarParams. If the chosen block is absent,
            ' xlBasis stays Nothing and all block-level settings are skipped without any error.
            If IsNumeric(azId) AndAlso CType(azId, Integer) < 8 Then
                If xmlRequest.GetElementsByTagName("fpcParms").Count > 0 Then xlBasis = DirectCast(xmlRequest.GetElementsByTagName("fpcParms")(0), XmlElement)
            ElseIf IsNumeric(azId) AndAlso CType(azId, Integer) >= 8 Then
                algnType = "calcEarParams"
                If xmlRequest.GetElementsByTagName("calcEarParams").Count > 0 Then xlBasis = DirectCast(xmlRequest.GetElementsByTagName("calcEarParams")(0), XmlElement)
            Else
                dbg.Log("Invalid ConfigSwitch")
                lstErrors.Add("Invalid ConfigSwitch")
            End If


            If Not xlBasis Is Nothing Then
                If xlBasis.GetElementsByTagName("commandParams").Count > 0 Then
                    xlOptions = DirectCast(xlBasis.GetElementsByTagName("commandParams")(0), XmlElement)

                    blnFound = False
                    ' Every policy element named calcExitAreaEarDistType is checked. Its text must
                    ' be a DistanceTypes member name, and that member's value must be 3, the one
                    ' the log message calls NM; any other value adds an error.
                    For Each el In xlOptions.GetElementsByTagName("policy")
                        st = el.GetAttribute("name")
                        If st = "calcExitAreaEarDistType" Then
                            blnFound = True
                            If [Enum].IsDefined(GetType(DistanceTypes), el.InnerText) Then
                                If CType([Enum].Parse(GetType(DistanceTypes), el.InnerText), Integer) <> 3 Then
                                    dbg.Log("Only compute distances in NM is currently supported")
                                    lstErrors.Add("CalcExitAreaEarDistType of NM must be user ")
                                End If
                            Else
                                dbg.Log("Invalid distance policy setting: " & el.InnerText)
                                lstErrors.Add("Invalid CalcExitAreaDistSetting")

                            End If
                        End If
                    Next

                    ' The distance policy is reported missing only when commandParams exists; a
                    ' block with no commandParams skips this requirement.
                    If Not blnFound Then
                        dbg.Log("Error:  calcExitAreaEarDistType was not supplied in fpc XML")
                        lstMissingRequired.Add("calcExitAreaEarDistType")
                    End If
                End If

                ' runSpecs and each of its children are optional. Values are matched
                ' case-insensitively through ToLower, and unrecognized ones add an error prefixed
                ' with algnType.
                If xlBasis.GetElementsByTagName("runSpecs").Count > 0 Then
                    xlRunSpecs = DirectCast(xlBasis.GetElementsByTagName("runSpecs")(0), XmlElement)
                    If xlRunSpecs.GetElementsByTagName("calcType").Count > 0 Then
                        Select Case xlRunSpecs.GetElementsByTagName("calcType")(0).InnerText.ToLower
                            Case "engineinop"
                                fpcEr.CalcType = EaglERInteropServices.CalcTypes.EngineInop
                            Case "depressurization"
                                fpcEr.CalcType = EaglERInteropServices.CalcTypes.Depressurization
                            Case "combined"
                                fpcEr.CalcType = EaglERInteropServices.CalcTypes.Combined
                            Case "split"
                                fpcEr.CalcType = EaglERInteropServices.CalcTypes.Split
                            Case Else
                                dbg.Log("Error:  invalid calcType value passed " & xlRunSpecs.GetElementsByTagName("calcType")(0).InnerText)
                                lstErrors.Add("Error in " & algnType & ": calcType")
                        End Select
                    End If

                    If xlRunSpecs.GetElementsByTagName("calcMethod").Count > 0 Then
                        Select Case xlRunSpecs.GetElementsByTagName("calcMethod")(0).InnerText.ToLower
                            Case "one"
                                fpcEr.CalcMethod = EaglERInteropServices.CalcMethods.One
                            Case "two"
                                fpcEr.CalcMethod = EaglERInteropServices.CalcMethods.Two
                            Case "both"
                                fpcEr.CalcMethod = EaglERInteropServices.CalcMethods.Both
                            Case Else
                                dbg.Log("Error:  invalid calcMethod value passed " & xlRunSpecs.GetElementsByTagName("calcMethod")(0).InnerText)
                                lstErrors.Add("Error in " & algnType & ": calcMethod")
                        End Select
                    End If

                    If xlRunSpecs.GetElementsByTagName("DepressMandatory").Count > 0 Then
                        Select Case xlRunSpecs.GetElementsByTagName("DepressMandatory")(0).InnerText.ToLower
                            Case "true"
                                fpcEr.DepressMandatory = True
                            Case "false"
                                fpcEr.DepressMandatory = False
                            Case Else
                                dbg.Log("Error:  invalid DepressMandatory value passed " & xlRunSpecs.GetElementsByTagName("DepressMandatory")(0).InnerText)
                                lstErrors.Add("Error in " & algnType & ": DepressMandatory")
                        End Select
                    End If

                    ' The maximum distance must parse as a number and fall within 130 to 2000
                    ' inclusive. For example 120 adds an out-of-range error to lstErrors, while
                    ' "abc" adds "fpcParmsMaxAltDistEngineInop" to lstInvalidVal, with the block
                    ' name joined directly to the field name.
                    If xlRunSpecs.GetElementsByTagName("MaxAltDistEngineInop").Count > 0 Then
                        If IsNumeric(xlRunSpecs.GetElementsByTagName("MaxAltDistEngineInop")(0).InnerText) Then
                            If CInt(xlRunSpecs.GetElementsByTagName("MaxAltDistEngineInop")(0).InnerText) >= 130 AndAlso CInt(xlRunSpecs.GetElementsByTagName("MaxAltDistEngineInop")(0).InnerText) <= 2000 Then
                                fpcEr.MaxAltDistEngineInop = CInt(xlRunSpecs.GetElementsByTagName("MaxAltDistEngineInop")(0).InnerText)
                            Else
                                dbg.Log("Invalid value passed in MaxAltDistEngineInop")
                                lstErrors.Add("Error in " & algnType & ": MaxAltDistEngineInop is out of range")
                            End If
                        Else
                            dbg.Log("Invalid value passed for MaxAltDistEngineInop")
                            lstInvalidVal.Add(String.Concat("", algnType, "MaxAltDistEngineInop"))
                        End If
                    End If

                    If xlRunSpecs.GetElementsByTagName("MaxAltDistDepress").Count > 0 Then
                        If IsNumeric(xlRunSpecs.GetElementsByTagName("MaxAltDistDepress")(0).InnerText) Then
                            If CInt(xlRunSpecs.GetElementsByTagName("MaxAltDistDepress")(0).InnerText) >= 130 AndAlso CInt(xlRunSpecs.GetElementsByTagName("MaxAltDistDepress")(0).InnerText) <= 2000 Then
                                fpcEr.MaxAltDistDepress = CInt(xlRunSpecs.GetElementsByTagName("MaxAltDistDepress")(0).InnerText)
                            Else
                                dbg.Log("Invalid value passed in MaxAltDistDepress")
                                lstErrors.Add("Error in " & algnType & ": MaxAltDistDepress is out of range")
                            End If
                        Else
                            dbg.Log("Invalid value passed for MaxAltDistDepress")
                            lstInvalidVal.Add((String.Concat("", algnType, "MaxAltDistDepress")))
                        End If
                    End If

                    ' Unsuitable airports and option codes are only cleared and reloaded when
                    ' runSpecs is present, because both steps sit inside the runSpecs branch.
                    fpcEr.UnsuitableApts.Clear()

                    If xlBasis.GetElementsByTagName("unsuitableApts").Count > 0 Then
                        elUApts = DirectCast(xlBasis.GetElementsByTagName("unsuitableApts")(0), XmlElement)
                        lngLoop1 = 0
                        ' The type attribute maps calculated to 0, user to 1 and exclude to 2.
                        ' lngLoop1 is not reset for each element, so an unknown or missing type
                        ' reuses the previous element's value, or 0 for the first element.
                        For Each el In elUApts.GetElementsByTagName("unsuitableApt")
                            Select Case el.GetAttribute("type")
                                Case "calculated"
                                    lngLoop1 = 0
                                Case "user"
                                    lngLoop1 = 1
                                Case "exclude"
                                    lngLoop1 = 2
                            End Select
                            fpcEr.UnsuitableApts.Add(lngLoop1, el.InnerText)
                        Next

                    End If

                    fpcEr.OptionCodes.Clear()

                    If xlBasis.GetElementsByTagName("optionCodes").Count > 0 Then
                        elOptionCodes = DirectCast(xlBasis.GetElementsByTagName("optionCodes")(0), XmlElement)
                        ' Option codes are keyed by their name attribute, with the element text as
                        ' the value.
                        For Each el In elOptionCodes.GetElementsByTagName("optionCode")
                            fpcEr.OptionCodes.Add(el.GetAttribute("name"), el.InnerText)
                        Next
                    End If
                End If
            End If

            ' The MEL/CDL list and the full request XML are handed to the service even when
            ' validation failed and no calculation will run.
            fpcEr.MELCDLs = lstMelCdls
            fpcEr.XmlRequest = xmlRequest.OuterXml
            ' Starting from Init means that when validation blocks the calculation, the reply
            ' carries Init's integer code; the -1 branch below applies only if co equals None
            ' while bSuccessfulEnroute is still false.
            co = EaglERInteropServices.ErrCodes.Init
            If lstMissingRequired.Count = 0 AndAlso lstInvalidVal.Count = 0 AndAlso lstErrors.Count = 0 Then
                dbg.Log("Missing required parameters count 0. eateor30 = " & eateor30 & ". Calculating enroute...")
                co = fpcEr.GetEnrouteUserParms(EaglERInteropServices.FormModes.NonInteract)
                If co = EaglERInteropServices.ErrCodes.None Then
                    bSuccessfulEnroute = True
                Else
                    dbg.Log("Failure on get enroute user parms:  " & co.ToString)
                    bSuccessfulEnroute = False
                End If
            End If

            ' Reply shape: a data element with name "mmserpc", the request's rolId and
            ' mmserpcRetVal, holding one xresponse child.
            xmlOut = New XmlDocument
            elOut = xmlOut.CreateElement("data")

            xlAtt = xmlOut.CreateAttribute("name")
            xlAtt.InnerText = "mmserpc"
            elOut.Attributes.Append(xlAtt)
            xlAtt = xmlOut.CreateAttribute("rolId")
            xlAtt.InnerText = rolIn
            elOut.Attributes.Append(xlAtt)

            If Not bSuccessfulEnroute Then

                xlAtt = xmlOut.CreateAttribute("mmserpcRetVal")

                If Not co = EaglERInteropServices.ErrCodes.None Then
                    xlAtt.InnerText = CType(co, Integer)
                Else
                    xlAtt.InnerText = "-1"
                End If

                elOut.Attributes.Append(xlAtt)


                ' The failure text is assembled in a fixed order: missing, invalid, errors, then
                ' the service's own message, with a line feed between sections. For example,
                ' missing atcCode and std plus a calcType error gives "Missing Required:
                ' atcCode,std", a line feed, then "Errors: Error in fpcParms: calcType".
                xlResponse = xmlOut.CreateElement("xresponse")
                If lstMissingRequired.Count > 0 Then xlResponse.InnerText = "Missing Required: " & Join(lstMissingRequired.ToArray, ",")
                If lstInvalidVal.Count > 0 Then
                    ' The non-empty check keeps the text from starting with a line feed when
                    ' earlier sections were empty.
                    If xlResponse.InnerText <> String.Empty Then xlResponse.InnerText &= vbLf
                    xlResponse.InnerText &= "Invalid values: " & Join(lstInvalidVal.ToArray, ",")
                End If
                If lstErrors.Count > 0 Then
                    If xlResponse.InnerText <> String.Empty Then xlResponse.InnerText &= vbLf
                    xlResponse.InnerText &= "Errors: " & Join(lstErrors.ToArray, ",")
                End If
                If fpcEr.ErrorMessage <> String.Empty Then
                    If xlResponse.InnerText <> String.Empty Then xlResponse.InnerText &= vbLf
                    xlResponse.InnerText &= fpcEr.ErrorMessage
                End If

                elOut.AppendChild(xlResponse)
            Else
                xlAtt = xmlOut.CreateAttribute("mmserpcRetVal")
                xlAtt.InnerText = "0"
                elOut.Attributes.Append(xlAtt)

                ' On success xresponse is present but left empty.
                xlResponse = xmlOut.CreateElement("xresponse")
                elOut.AppendChild(xlResponse)

            End If

            xmlOut.AppendChild(elOut)

            dbg.Log(xmlOut.OuterXml)

            ' The sql helper is created once and then kept. Its server list comes from the first
            ' of fpcTo, fpcLd and fpcEr that is not Nothing, with a single fixed host used only
            ' when all three are Nothing.
            If sql Is Nothing Then
                If Not fpcTo Is Nothing Then
                    servers = fpcTo.DbServers
                ElseIf Not fpcLd Is Nothing Then
                    servers = fpcLd.DbServers
                ElseIf Not fpcEr Is Nothing Then
                    servers = fpcEr.DbServers
                Else
                    servers = New List(Of String)
                    servers.Add("dbhost01.example")
                End If

                sql = New clsSql(servers)

            End If

            ' Both tests ignore case: the params action attribute equal to "save", or reqAction
            ' equal to "calculate", sends the reply to the database instead of returning it.
            If (action.ToLower = "save" OrElse reqAct.ToLower = "calculate") Then
                ' A negative SEQ means no database write takes place for this request.
                If SEQ > -1 Then
                    ' Single quotes inside the XML and the machine name are doubled so they stay
                    ' inside the SQL string literals; SEQ is appended as a number.
                    sqlCmd = "exec write_pxi_xml " & _
                    "@xml = '" & xmlOut.OuterXml.Replace("'", "''") & "', " & _
                    "@desc = '" & System.Environment.MachineName.Replace("'", "''") & "', " & _
                    "@seq = " & SEQ

                    ' RunCommand returning 1 is treated as a successful insert; any other result
                    ' is logged together with sql.LastError.
                    If sql.RunCommand(sqlCmd) = 1 Then
                        dbg.Log("Successful insert of azb data")
                    Else
                        dbg.Log("Could not insert into azb:")
                        dbg.Log(Me.sql.LastError)
                    End If

                End If
            Else
                Return xmlOut.OuterXml
            End If

        Catch ex As Exception
            ' Any exception thrown during validation, calculation, reply building or the database
            ' write ends here, and an alert line carrying the rolId and a UTC timestamp is built
            ' in place of the normal reply.
            Dim alertMsg As String
            dbg.Log("Error in loading response")
            dbg.Log(ex.Message)
            alertMsg = "Error: Trigger alert for rolId '" & rolIn & "' at " & DateTime.UtcNow.ToString("yyyy-MM-dd HH:mm:ss") & " UTC"

            ' reqAction is read again from xlSub, guarded against Nothing for failures that
            ' happened before the params element was found.
            If action.ToLower = "save" OrElse (xlSub IsNot Nothing AndAlso xlSub.GetAttribute("reqAction").ToLower = "calculate") Then
                ' sql is also checked because the exception may have been thrown before the
                ' database helper was created.
                If SEQ > -1 AndAlso sql IsNot Nothing Then
                    sqlCmd = "exec write_pxi_xml " & _
                    "@xml = '" & alertMsg.Replace("'", "''") & "', " & _
                    "@desc = '" & System.Environment.MachineName.Replace("'", "''") & "', " & _
                    "@seq = " & SEQ
                    If sql.RunCommand(sqlCmd) = 1 Then
                        dbg.Log("Successful insert of azb data")
                        ' The Boolean is handed back from this String function as its text form,
                        ' "True" or "False".
                        Return True
                    Else
                        dbg.Log("Could not insert into azb:")
                        dbg.Log(sql.LastError)
                        Return False
                    End If

                End If
            Else
                ' Requests that are not save or calculate receive the alert text as the function's
                ' result.
                Return alertMsg
            End If

        End Try
    End Function

End Class
