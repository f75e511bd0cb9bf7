' Handles one enroute-parameters request held in the shared xmlRequest document and produces the
' reply. The request's parms element decides the path: a numeric version above 12 goes to
' EParmsIn_13, and any other version is read, validated and loaded into the shared fpcEr engine.
' Problems are collected in three lists, and the engine's GetEnrouteUserParms runs only when all
' three are empty. A reply element is then built with a code attribute and a messages element.
' Depending on the action and APType attributes, the reply is either returned to the caller or
' written to the database through the shared sql client, using SEQ.
Imports System.Xml

Imports AdEagleInterop
Imports AdEaglERInterop

Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns the reply XML, or String.Empty when the engine cannot be initialized. It returns
    ''' Nothing when the reply goes to the database instead, because the function then reaches its
    ''' end with no Return. The Catch path returns "$ERROR", or the Booleans True or False converted
    ''' to the strings "True" or "False".
    ''' </summary>
    Public Function EParmsIn() As String
        ' These two are declared outside the Try so the Catch block can still use them to decide
        ' where the error result goes.
        Dim sAction As String = String.Empty
        Dim e As XmlElement = Nothing

        Try
            Dim sAPType As String = String.Empty
            Dim sBase64 As String = String.Empty
            Dim sEchoBase64 As String = String.Empty
            Dim sVersion As String = String.Empty
            Dim sCallBack As String = String.Empty
            Dim sCompression As String = String.Empty

            Dim lMessages As New List(Of String)
            Dim lDebugMessages As New List(Of String)
            Dim lWarnings As New List(Of String)

            ' GetElementsByTagName searches the whole document and only the first match is used.
            ' If the parms element is absent, e is Nothing and the next line throws. The Catch
            ' block then returns "$ERROR", because sAction is still empty and e is Nothing.
            e = CType(xmlRequest.GetElementsByTagName(clsXML.XML_E_PARMS)(0), XmlElement)
            sAPType = e.GetAttribute(clsXML.XML_ATTRIB_APTYPE)
            sBase64 = e.GetAttribute(clsXML.XML_ATTRIB_BASE64)
            sEchoBase64 = e.GetAttribute(clsXML.XML_ATTRIB_ECHORESPONSE)
            sVersion = e.GetAttribute(clsXML.XML_ATTRIB_VERSION)
            sCallBack = e.GetAttribute(clsXML.XML_ATTRIB_CALLBACK)
            sCompression = e.GetAttribute(clsXML.XML_ATTRIB_COMPRESSION)
            sAction = e.GetAttribute(clsXML.XML_ATTRIB_ACTION)

            ' IsNumeric accepts decimals and CInt rounds them. For example, "12.6" becomes 13 and
            ' is delegated, while "12.4" becomes 12 and is handled here.
            If IsNumeric(sVersion) Then
                If CInt(sVersion) > 12 Then
                    dbg.Log("Version attribute is higher than this client can handle")
                    Return EParmsIn_13()
                End If
            End If

            ' fpcEr is kept between requests. After a failed initialization it is set back to
            ' Nothing so the next request tries to create it again.
            If fpcEr Is Nothing Then
                fpcEr = New EaglERInteropServices()
                If fpcEr Is Nothing OrElse fpcEr.Initialized = False Then
                    MessageBox.Show("Failed to initialize enroute server, " & _
                        "check eagl eagler server for help", "Error", _
                        MessageBoxButtons.OK, MessageBoxIcon.Error)
                    fpcEr = Nothing
                    Return String.Empty
                End If
            End If
            ' Clears the engine's per-request state before any field is set. bSuccessfulEnroute
            ' and ErrorMessage are reset because the reply reads them later.
            fpcEr.Clear()
            bSuccessfulEnroute = False
            fpcEr.ErrorMessage = String.Empty

            ' An empty Base64 value only adds a message here. Any entry in lMessages stops the
            ' engine call, and the value is still echoed unchanged into the reply.
            If sBase64 = String.Empty Then
                dbg.Log("WARNING: No Base64 attribue defined in request.  Must define value 0 or 1")
                lMessages.Add("WARNING: No Base64 attribue defined in request.  Must define value 0 or 1")
            End If

            ' A numeric "0" or "1" passes. A numeric "2" adds a message. An empty value is only
            ' logged. A non-empty, non-numeric value such as "abc" adds a message. Every added
            ' message stops the calculation.
            If IsNumeric(sEchoBase64) Then
                Select Case CLng(sEchoBase64)
                    Case 0, 1
                    Case Else
                        dbg.Log("WARNING: EchoBase64 attribute invalid.  Must have value 0 or 1")
                        lMessages.Add("WARNING: EchoBase64 attribute invalid.  Must have value 0 or 1")
                End Select
            Else
                dbg.Log("INFO: EchoBase64 attribute missing or invalid.  Using default value 0")
                If sEchoBase64 <> String.Empty Then
                    lMessages.Add("EchoBase64 attribute missing or invalid.  Using default value 0")
                End If
            End If

            ' A missing required element is recorded in lDebugMessages by its tag name. The reply
            ' later lists these names as missing nodes.
            If xmlRequest.GetElementsByTagName(clsXML.XML_E_ATCCODE).Count > 0 Then
                fpcEr.AtcCode = xmlRequest.GetElementsByTagName(clsXML.XML_E_ATCCODE)(0).InnerText
            Else
                dbg.Log("ERROR: AtcCode not defined, can not calculate ER User parms.")
                lDebugMessages.Add(clsXML.XML_E_ATCCODE)
            End If

            ' System is optional. A blank value is skipped, and a kept value is upper-cased but
            ' not trimmed.
            If xmlRequest.GetElementsByTagName(clsXML.XML_E_SYSTEM).Count > 0 AndAlso _
            xmlRequest.GetElementsByTagName(clsXML.XML_E_SYSTEM)(0).InnerText.Trim <> String.Empty Then
                fpcEr.System = xmlRequest.GetElementsByTagName(clsXML.XML_E_SYSTEM)(0).InnerText.ToUpper
            End If

            ' Username is optional, so an absent element records nothing.
            If xmlRequest.GetElementsByTagName(clsXML.XML_E_USERNAME).Count > 0 Then
                fpcEr.Username = xmlRequest.GetElementsByTagName(clsXML.XML_E_USERNAME)(0).InnerText
            End If

            If xmlRequest.GetElementsByTagName(clsXML.XML_E_FLIGHTNUM).Count > 0 Then
                fpcEr.FlightNum = xmlRequest.GetElementsByTagName(clsXML.XML_E_FLIGHTNUM)(0).InnerText.Trim()
            Else
                dbg.Log("ERROR: FlightNum not defined, can not calculate ER User parms.")
                lDebugMessages.Add(clsXML.XML_E_FLIGHTNUM)
            End If

            ' SDD and STD are passed on as raw text without trimming, unlike the flight number and
            ' airport codes.
            If xmlRequest.GetElementsByTagName(clsXML.XML_E_SDD).Count > 0 Then
                fpcEr.SDD = xmlRequest.GetElementsByTagName(clsXML.XML_E_SDD)(0).InnerText
            Else
                dbg.Log("ERROR: SDD not defined, can not calculate ER User parms.")
                lDebugMessages.Add(clsXML.XML_E_SDD)
            End If

            If xmlRequest.GetElementsByTagName(clsXML.XML_E_STD).Count > 0 Then
                fpcEr.STD = xmlRequest.GetElementsByTagName(clsXML.XML_E_STD)(0).InnerText
            Else
                dbg.Log("ERROR: STD not defined, can not calculate ER User parms.")
                lDebugMessages.Add(clsXML.XML_E_STD)
            End If

            If xmlRequest.GetElementsByTagName(clsXML.XML_E_APCODEORG).Count > 0 Then
                fpcEr.ApCodeOrigin = xmlRequest.GetElementsByTagName(clsXML.XML_E_APCODEORG)(0).InnerText.Trim
            Else
                dbg.Log("ERROR: APCodorg not defined, can not calculate ER User parms.")
                lDebugMessages.Add(clsXML.XML_E_APCODEORG)
            End If

            If xmlRequest.GetElementsByTagName(clsXML.XML_E_APCODEDEST).Count > 0 Then
                fpcEr.ApCodeDest = xmlRequest.GetElementsByTagName(clsXML.XML_E_APCODEDEST)(0).InnerText.Trim
            Else
                dbg.Log("ERROR: APCoddst not defined, can not calculate ER User parms.")
                lDebugMessages.Add(clsXML.XML_E_APCODEDEST)
            End If

            If xmlRequest.GetElementsByTagName(clsXML.XML_E_AIRCRAFTID).Count > 0 Then
                fpcEr.AircraftID = xmlRequest.GetElementsByTagName(clsXML.XML_E_AIRCRAFTID)(0).InnerText.Trim
            Else
                dbg.Log("ERROR: InpMnc not defined, can not calculate ER User parms.")
                lDebugMessages.Add(clsXML.XML_E_AIRCRAFTID)
            End If

            If xmlRequest.GetElementsByTagName(clsXML.XML_E_AIRCRAFTTYPE).Count > 0 Then
                fpcEr.AircraftType = xmlRequest.GetElementsByTagName(clsXML.XML_E_AIRCRAFTTYPE)(0).InnerText
            Else
                dbg.Log("ERROR: InpAct not defined, can not calculate ER User parms.")
                lDebugMessages.Add(clsXML.XML_E_AIRCRAFTTYPE)
            End If

            If xmlRequest.GetElementsByTagName(clsXML.XML_E_ENGTYPE).Count > 0 Then
                fpcEr.EngineType = xmlRequest.GetElementsByTagName(clsXML.XML_E_ENGTYPE)(0).InnerText
            Else
                dbg.Log("ERROR: InpEng not defined, can not calculate ER User parms.")
                lDebugMessages.Add(clsXML.XML_E_ENGTYPE)
            End If


            ' The list is always assigned to the engine, so a request with no MEL/CDL items
            ' replaces the engine's list with an empty one.
            Dim vMelCdls As ArrayList = New ArrayList()
            If xmlRequest.GetElementsByTagName(clsXML.XML_XDR_MELCDLS).Count > 0 Then
                Dim eMelCdls As XmlElement = CType(xmlRequest.GetElementsByTagName(clsXML.XML_XDR_MELCDLS)(0), XmlElement)
                ' Whitespace-only items are skipped. Kept items are not trimmed.
                For iDefCount As Integer = 0 To eMelCdls.GetElementsByTagName(clsXML.XML_XDR_MELCDL).Count - 1
                    If eMelCdls.GetElementsByTagName(clsXML.XML_XDR_MELCDL)(iDefCount).InnerText.Trim <> String.Empty Then
                        vMelCdls.Add(eMelCdls.GetElementsByTagName(clsXML.XML_XDR_MELCDL)(iDefCount).InnerText)
                    End If
                Next
            End If

            ' Weather MEL/CDL items are appended to the same list after the plain ones, without
            ' removing duplicates.
            If xmlRequest.GetElementsByTagName(clsXML.XML_XDR_WXR_MELCDLS).Count > 0 Then
                Dim eWxrMelCdls As XmlElement = CType(xmlRequest.GetElementsByTagName(clsXML.XML_XDR_WXR_MELCDLS)(0), XmlElement)
                For iWxrMelCdlCount As Integer = 0 To eWxrMelCdls.GetElementsByTagName(clsXML.XML_XDR_WXR_MELCDL).Count - 1
                    If eWxrMelCdls.GetElementsByTagName(clsXML.XML_XDR_WXR_MELCDL)(iWxrMelCdlCount).InnerText.Trim <> String.Empty Then
                        vMelCdls.Add(eWxrMelCdls.GetElementsByTagName(clsXML.XML_XDR_WXR_MELCDL)(iWxrMelCdlCount).InnerText)
                    End If
                Next
            End If

            Dim eInp As XmlElement = Nothing
            Dim sInp As String = XML_E_INP
            ' A version below 8 reads the XML_E_INP section, and a version from 8 through 12 reads
            ' XML_016_E_INPUTS. sInp also names the section inside error messages. For example,
            ' version "7" gives messages that start with the XML_E_INP name.
            If IsNumeric(sVersion) AndAlso CInt(sVersion) < 8 Then
                If xmlRequest.GetElementsByTagName(sInp).Count > 0 Then
                    eInp = CType(xmlRequest.GetElementsByTagName(sInp)(0), XmlElement)
                End If
            ElseIf IsNumeric(sVersion) AndAlso CInt(sVersion) >= 8 Then
                sInp = XML_016_E_INPUTS
                If xmlRequest.GetElementsByTagName(sInp).Count > 0 Then
                    eInp = CType(xmlRequest.GetElementsByTagName(sInp)(0), XmlElement)
                End If
            Else
                ' An empty or non-numeric version adds a message, which stops the calculation even
                ' though every other field is still read.
                dbg.Log("ERROR: Unknown XML Version.")
                lMessages.Add("ERROR: Unknown XML Version.")
            End If

            ' If the chosen section is absent, all unit and mode settings below are skipped
            ' without an error, and the engine keeps the values left by Clear.
            If Not eInp Is Nothing Then
                If eInp.GetElementsByTagName(XML_E_EDP).Count > 0 Then
                    Dim eEdp As XmlElement = CType(eInp.GetElementsByTagName(XML_E_EDP)(0), XmlElement)
                    Dim bFound As Boolean = False
                    ' Every units element whose mode is the NM mode is checked, not only the
                    ' first.
                    For Each n As XmlElement In eEdp.GetElementsByTagName(XML_E_UNITS)
                        Dim sUnits As String = n.GetAttribute(XML_ATTRIB_MODE)
                        If sUnits = XML_VALUE_NM_MODE Then
                            bFound = True
                            ' Enum.IsDefined with a string matches member names exactly and
                            ' case-sensitively, so numeric text is reported as undefined. Only the
                            ' NonSpecific member passes. Any other defined member adds
                            ' ERROR_UNITS_substituted, which also stops the calculation.
                            If [Enum].IsDefined(GetType(DistanceTypes), n.InnerText) Then
                                If CType([Enum].Parse(GetType(DistanceTypes), n.InnerText), DistanceTypes) <> DistanceTypes.NonSpecific Then
                                    dbg.Log("Default Units Specified, using defualt units.")
                                    lMessages.Add(ERROR_UNITS_substituted)
                                End If
                            Else
                                dbg.Log("ERROR: " & n.InnerText & " not a defined value for units.")
                                lMessages.Add(ERROR_UNITS)
                            End If
                        End If
                    Next
                    ' When the units section exists but has no NM-mode entry, the path is recorded
                    ' as a missing node.
                    If Not bFound Then
                        dbg.Log("ERROR: units mode attribute missing in EDP.edp.units.")
                        lDebugMessages.Add("EDP.edp.units.")
                    End If
                End If

                If eInp.GetElementsByTagName(XML_E_MODES).Count > 0 Then
                    Dim eModes As XmlElement = CType(eInp.GetElementsByTagName(XML_E_MODES)(0), XmlElement)

                    If eModes.GetElementsByTagName(XML_CONST_CALCTYPE).Count > 0 Then
                        ' The value is lower-cased before it is matched against the constants. An
                        ' unmatched value adds a message naming the section path, for example sInp
                        ' followed by the modes and calc type names.
                        Dim sCalcType As String = eModes.GetElementsByTagName(XML_CONST_CALCTYPE)(0).InnerText.ToLower
                        Select Case sCalcType
                            Case XML_VALUE_ENGINEINOP
                                fpcEr.CalcType = EaglERInteropServices.CalcTypes.EngineInop
                            Case XML_VALUE_DEPRESS
                                fpcEr.CalcType = EaglERInteropServices.CalcTypes.Depressurization
                            Case XML_VALUE_COMBINED
                                fpcEr.CalcType = EaglERInteropServices.CalcTypes.Combined
                            Case XML_VALUE_SPLIT
                                fpcEr.CalcType = EaglERInteropServices.CalcTypes.Split
                            Case Else
                                dbg.Log("ERROR: InpCmp not a defined value for calc type: " & eModes.GetElementsByTagName(XML_CONST_CALCTYPE)(0).InnerText)
                                lMessages.Add("ERROR: Bad " & sInp & "." & XML_E_MODES & "." & XML_CONST_CALCTYPE)
                        End Select
                    End If

                    ' Calc method follows the same pattern as calc type: an absent element keeps
                    ' the engine's value, and an unknown one stops the calculation.
                    If eModes.GetElementsByTagName(XML_CONST_CALCMETHOD).Count > 0 Then
                        Dim sCalcMethod As String = eModes.GetElementsByTagName(XML_CONST_CALCMETHOD)(0).InnerText.ToLower()

                        Select Case sCalcMethod
                            Case XML_VALUE_METHOD_ONE
                                fpcEr.CalcMethod = EaglERInteropServices.CalcMethods.One
                            Case XML_VALUE_METHOD_TWO
                                fpcEr.CalcMethod = EaglERInteropServices.CalcMethods.Two
                            Case XML_VALUE_METHOD_BOTH
                                fpcEr.CalcMethod = EaglERInteropServices.CalcMethods.Both
                            Case Else
                                dbg.Log("ERROR: InpMthod not a defined value for  eCalcMode: " & _
                                        eModes.GetElementsByTagName(XML_CONST_CALCMETHOD)(0).InnerText)
                                lMessages.Add("ERROR: Bad " & sInp & "." & XML_E_MODES & "." & XML_CONST_CALCMETHOD)
                        End Select
                    End If

                    ' Only the two boolean constants are accepted after lower-casing. Anything
                    ' else is reported as a bad value.
                    If eModes.GetElementsByTagName(XML_CONST_DEPRESSMANDATORY).Count > 0 Then
                        Dim sDep As String = eModes.GetElementsByTagName(XML_CONST_DEPRESSMANDATORY)(0).InnerText.ToLower()
                        Select Case sDep
                            Case XML_VALUE_TRUE
                                fpcEr.DepressMandatory = True
                            Case XML_VALUE_FALSE
                                fpcEr.DepressMandatory = False
                            Case Else
                                dbg.Log("ERROR: Eadep depressurization mand not a value value: " & eModes.GetElementsByTagName(XML_CONST_DEPRESSMANDATORY)(0).InnerText)
                                lMessages.Add("ERROR: Bad " & sInp & "." & XML_E_MODES & "." & XML_CONST_DEPRESSMANDATORY)
                        End Select
                    End If

                    'InpRedAlt
                    If eModes.GetElementsByTagName(XML_CONST_MAXALTDISTENGINEINOP).Count > 0 Then
                        ' The accepted range is 130 to 2000 inclusive. CInt rounds decimals, so
                        ' "129.6" becomes 130 and passes, while "2000.6" becomes 2001 and fails.
                        ' An out-of-range value goes to lMessages. A number too large for Integer
                        ' passes IsNumeric, but CInt then throws and control goes to the Catch
                        ' block.
                        If IsNumeric(eModes.GetElementsByTagName(XML_CONST_MAXALTDISTENGINEINOP)(0).InnerText) Then
                            If CInt(eModes.GetElementsByTagName(XML_CONST_MAXALTDISTENGINEINOP)(0).InnerText) >= 130 AndAlso _
                            CInt(eModes.GetElementsByTagName(XML_CONST_MAXALTDISTENGINEINOP)(0).InnerText) <= 2000 Then
                                fpcEr.MaxAltDistEngineInop = CInt(eModes.GetElementsByTagName(XML_CONST_MAXALTDISTENGINEINOP)(0).InnerText)
                            Else
                                dbg.Log("WARNING: InpRedAlt altitude range between 1300 and 20000, Using default...")
                                lMessages.Add("ERROR: Bad " & sInp & "." & XML_E_MODES & "." & XML_CONST_MAXALTDISTENGINEINOP & " Value must be between 130 and 2000, using default")
                            End If
                        Else
                            ' Non-numeric text goes to lWarnings rather than lMessages, so it
                            ' appears under ERROR_MESSAGE_BEGIN in the reply. It still stops the
                            ' calculation.
                            dbg.Log("ERROR: InpRedAlt must be numeric")
                            lWarnings.Add("ERROR: Bad " & sInp & "." & XML_E_MODES & "." & XML_CONST_MAXALTDISTENGINEINOP & " Must be numeric")
                        End If
                    End If

                    'InpRedAltDp
                    If eModes.GetElementsByTagName(XML_CONST_MAXALTDISTDEPRESS).Count > 0 Then
                        ' The depressurization limit uses the same 130 to 2000 range and the same
                        ' list for each outcome as the engine-inoperative limit above.
                        If IsNumeric(eModes.GetElementsByTagName(XML_CONST_MAXALTDISTDEPRESS)(0).InnerText) Then
                            If CInt(eModes.GetElementsByTagName(XML_CONST_MAXALTDISTDEPRESS)(0).InnerText) >= 130 AndAlso _
                            CInt(eModes.GetElementsByTagName(XML_CONST_MAXALTDISTDEPRESS)(0).InnerText) <= 2000 Then
                                fpcEr.MaxAltDistDepress = CInt(eModes.GetElementsByTagName(XML_CONST_MAXALTDISTDEPRESS)(0).InnerText)
                            Else
                                dbg.Log("WARNING: InpRedAltDp altitude range between 1300 and 20000, Using default...")
                                lMessages.Add("ERROR: Bad " & sInp & "." & XML_E_MODES & "." & XML_CONST_MAXALTDISTDEPRESS & " Value must be between 130 and 2000, using default")
                            End If
                        Else
                            dbg.Log("ERROR: InpRedAltDp must be numeric")
                            lWarnings.Add("ERROR: Bad " & sInp & "." & XML_E_MODES & "." & XML_CONST_MAXALTDISTDEPRESS & " Must be numeric")
                        End If
                    End If
                End If
            End If

            ' The MEL/CDL list and the full request text are given to the engine even when
            ' validation failed and no calculation will run.
            fpcEr.MELCDLs = vMelCdls
            fpcEr.XmlRequest = xmlRequest.OuterXml

            ' The code stays at Init whenever the engine is not called, and this value decides the
            ' reply's code attribute below.
            Dim eecErrorCode As EaglERInteropServices.ErrCodes = EaglERInteropServices.ErrCodes.Init

            ' The engine runs only when none of the three lists has an entry, and always in
            ' NonInteract mode.
            If lDebugMessages.Count = 0 AndAlso _
            lWarnings.Count = 0 AndAlso _
            lMessages.Count = 0 Then
                dbg.Log("Data Retrieved for: " & sEchoBase64 & " ")
                eecErrorCode = fpcEr.GetEnrouteUserParms(EaglERInteropServices.FormModes.NonInteract)
                If eecErrorCode = EaglERInteropServices.ErrCodes.None Then
                    bSuccessfulEnroute = True
                Else
                    dbg.Log("ERROR: Enroute error code: " & eecErrorCode.ToString)
                    bSuccessfulEnroute = False
                End If
            End If

            ' The reply is a new document. Its action attribute is always XML_ACTION_CALC,
            ' whatever action the request had, and the request's Base64 value is copied into it.
            Dim xml As New XmlDocument()
            Dim eParmsOut As XmlElement = xml.CreateElement(XML_E_PARMS_IS)

            Dim aAttrib As XmlAttribute = xml.CreateAttribute(XML_ATTRIB_ACTION)
            aAttrib.InnerText = clsXML.XML_ACTION_CALC
            eParmsOut.Attributes.Append(aAttrib)

            aAttrib = xml.CreateAttribute(clsXML.XML_ATTRIB_BASE64)
            aAttrib.InnerText = sBase64
            eParmsOut.Attributes.Append(aAttrib)

            If Not bSuccessfulEnroute Then
                aAttrib = xml.CreateAttribute(XML_ATTRIB_CODE)
                If eecErrorCode <> EaglERInteropServices.ErrCodes.None Then
                    ' The enum's underlying integer value is written as text. When validation
                    ' stopped the call, this is the value of Init.
                    aAttrib.InnerText = eecErrorCode
                Else
                    aAttrib.InnerText = ERROR_ERROR
                End If
                eParmsOut.Attributes.Append(aAttrib)

                '<Messages>
                Dim eErrorMessages As XmlElement = xml.CreateElement(XML_CONST_MESSAGES)
                ' Sections are added in a fixed order: missing nodes, then warnings, then
                ' messages, then the engine's own error text, separated by ERROR_ROW_SEP. Items
                ' inside a section are joined by ERROR_COL_SEP. For example, if SDD and STD are
                ' absent and the version is empty, the text is ERROR_AppendMissingXmlNodes plus
                ' the two tag names, then ERROR_ROW_SEP, then "ERROR:" with the version message.
                If lDebugMessages.Count > 0 Then
                    eErrorMessages.InnerText = ERROR_AppendMissingXmlNodes & Join(lDebugMessages.ToArray, ERROR_COL_SEP)
                End If

                If lWarnings.Count > 0 Then
                    If eErrorMessages.InnerText <> String.Empty Then
                        eErrorMessages.InnerText &= ERROR_ROW_SEP
                    End If
                    eErrorMessages.InnerText &= ERROR_MESSAGE_BEGIN & Join(lWarnings.ToArray, ERROR_COL_SEP)
                End If

                If lMessages.Count > 0 Then
                    If eErrorMessages.InnerText <> String.Empty Then
                        eErrorMessages.InnerText &= ERROR_ROW_SEP
                    End If
                    eErrorMessages.InnerText &= "ERROR:" & Join(lMessages.ToArray, ERROR_COL_SEP)
                End If

                ' Engine error text is appended last. It can only be non-empty after the engine
                ' has run, because it was cleared at the start.
                If fpcEr.ErrorMessage <> String.Empty Then
                    If eErrorMessages.InnerText <> String.Empty Then
                        eErrorMessages.InnerText &= ERROR_ROW_SEP
                    End If
                    eErrorMessages.InnerText &= fpcEr.ErrorMessage
                End If

                eParmsOut.AppendChild(eErrorMessages)
            Else
                'if call was successful, add "Success" text for code and an empty
                '<Messages> element.
                aAttrib = xml.CreateAttribute(XML_ATTRIB_CODE)
                ' On success the code is ERROR_SUCCESS and the messages element is present but
                ' empty, so a reader of the reply can rely on the element always existing.
                aAttrib.InnerText = ERROR_SUCCESS
                eParmsOut.Attributes.Append(aAttrib)

                '<Messages>
                Dim eErrorMessages As XmlElement = xml.CreateElement(XML_CONST_MESSAGES)
                eParmsOut.AppendChild(eErrorMessages)
            End If

            xml.AppendChild(eParmsOut)

            dbg.Log(xml.OuterXml)

            ' The SQL client is created once and reused. Its server list comes from the first
            ' engine object that exists, checked in the order fpcTo, fpcLd, fpcEr.
            If sql Is Nothing Then
                Dim lServers As List(Of String)
                If Not fpcTo Is Nothing Then
                    lServers = fpcTo.DbServers
                ElseIf Not fpcLd Is Nothing Then
                    lServers = fpcLd.DbServers
                ElseIf Not fpcEr Is Nothing Then
                    lServers = fpcEr.DbServers
                Else
                    lServers = New List(Of String)
                    lServers.Add("No Database Available")
                End If
                sql = New clsSql(lServers)
            End If

            ' Both attributes are lower-cased before they are compared with the constants. A
            ' run-on-server action or an ER APType sends the reply to the database instead of
            ' returning it.
            If sAction.ToLower = XML_ACTION_RUNONSERVER OrElse _
            sAPType.ToLower = XML_APTYPE_ER Then
                ' With SEQ at -1 or below, nothing is written and the function still returns
                ' Nothing.
                If SEQ > -1 Then
                    ' Single quotes are doubled so the reply XML and machine name stay inside
                    ' their SQL string literals. Only a RunCommand result of 1 counts as a
                    ' successful insert.
                    If sql.RunCommand("EXEC procxmlcommandhandlerins '" & _
                            xml.OuterXml.Replace("'", "''") & _
                            "','0','" & Environment.MachineName.Replace("'", "''") & "'," & SEQ) = 1 Then

                        dbg.Log("Data Insert into database")
                    Else
                        dbg.Log("Data Insert Failed")
                        dbg.Log(sql.LastError)
                    End If
                End If
            Else
                ' Every other action or APType gets the reply XML back directly.
                Return xml.OuterXml
            End If

        Catch ex As Exception
            ' The exception text is only logged. The caller or database receives the fixed
            ' "$ERROR" marker instead.
            dbg.Log("Exception processing enroute request")
            dbg.Log(ex.Message)

            Dim s2 As String = "$ERROR"
            ' The local APType value is scoped to the Try block, so it is read again from e. e is
            ' Nothing when the parms element was never found.
            If sAction.ToLower = XML_ACTION_RUNONSERVER OrElse _
                    (Not e Is Nothing AndAlso e.GetAttribute(clsXML.XML_ATTRIB_APTYPE).ToLower = XML_APTYPE_ER) Then
                ' sql may still be Nothing if the exception came before the client was created. In
                ' that case, as with SEQ at -1 or below, nothing is written and the function
                ' returns Nothing.
                If SEQ > -1 AndAlso Not sql Is Nothing Then
                    If sql.RunCommand("EXEC procxmlcommandhandlerins '" & _
                            s2 & _
                            "','0','" & Environment.MachineName.Replace("'", "''") & "'," & SEQ) = 1 Then

                        dbg.Log("Data Insert into database")
                        ' The function returns String, so True and False reach the caller as
                        ' "True" and "False".
                        Return True
                    Else
                        dbg.Log("Data Insert Failed")
                        dbg.Log(sql.LastError)
                        Return False
                    End If
                End If
            Else
                ' For requests that do not use the database path, the caller receives "$ERROR" as
                ' the reply.
                Return s2
            End If
        End Try
    End Function

End Class
