' Handles the main form's Enroute and Landing buttons. The Enroute handler builds a new XML
' request from the shared basMain.xmlRequest. It copies the main request element's identity
' attributes and a fixed set of child elements, then hands the result's OuterXml to EnrouteParms
' in Show mode. The Landing handler calls CalcLanding in Show mode. After either call succeeds,
' btnDone is enabled only if the acceptance rules are met. Under TakeoffAndLanding, takeoff and
' landing must each be satisfied, either by its success flag or by a numeric limit in txtLimitMrtw
' or txtLimitMrlw. Both handlers log exceptions, show an error box, and restore and activate the
' form in Finally.
Option Strict Off
Option Explicit On

Imports System.Xml

Imports AdEagleInterop.EagleInteropServices
Imports AdEagleInterop.EagleInteropServices.Fields
Imports System.Windows.Forms.ProgressBar

Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form

    'gets set in EditBox triggers if takeoff completed...used in determining whether to enable btnDone
    'gets set in EditBox triggers if landing completed...used in determining whether to enable btnDone

    Private Sub btnEnroute_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEnroute.Click

        ' Every step, including the EnrouteParms call, sits inside this Try, so any failure goes
        ' to the shared Catch and the form is still restored in Finally.
        Try

            Dim sTemp As String = String.Empty
            Dim sAircraftType As String = String.Empty
            Dim sAircraftSubType As String = String.Empty
            Dim sIdent As String = String.Empty
            Dim sAircraftSerialNumber As String = String.Empty
            Dim colXmlAttr As XmlAttribute

            Dim entityAttributes As New List(Of String)
            Dim missingElements As New List(Of String)
            Dim missingValues As New List(Of String)

            Dim xmlEnrtRequest As XmlDocument = New XmlDocument
            Dim xmlEnrtElement As XmlElement = xmlEnrtRequest.CreateElement(XmlTagConstants.Root)
            Dim xmlTempElement As XmlElement
            ' Takes the first main request element from the shared request. If there is none, the
            ' indexer yields Nothing and the GetAttribute call below throws, which ends in the
            ' Catch.
            Dim xmlMainRequestElem As XmlElement = CType(basMain.xmlRequest.GetElementsByTagName(XmlTagConstants.MainRqstElem)(0), XmlElement)

            ' GetAttribute returns an empty string for a missing attribute, so each of the five
            ' attributes is always written to the new root, possibly empty.
            sTemp = xmlMainRequestElem.GetAttribute(XmlTagConstants.ReqId)
            colXmlAttr = xmlEnrtRequest.CreateAttribute(XmlTagConstants.ReqId)
            colXmlAttr.InnerText = sTemp
            xmlEnrtElement.Attributes.Append(colXmlAttr)

            ' The subtype is kept in a variable because it later decides which wind layer element
            ' name is copied.
            sAircraftType = xmlMainRequestElem.GetAttribute(XmlTagConstants.AcftType)
            colXmlAttr = xmlEnrtRequest.CreateAttribute(XmlTagConstants.AcftType)
            colXmlAttr.InnerText = sAircraftType
            xmlEnrtElement.Attributes.Append(colXmlAttr)

            sAircraftSubType = xmlMainRequestElem.GetAttribute(XmlTagConstants.AcftSubType)
            colXmlAttr = xmlEnrtRequest.CreateAttribute(XmlTagConstants.AcftSubType)
            colXmlAttr.InnerText = sAircraftSubType
            xmlEnrtElement.Attributes.Append(colXmlAttr)

            sIdent = xmlMainRequestElem.GetAttribute(XmlTagConstants.Ident)
            colXmlAttr = xmlEnrtRequest.CreateAttribute(XmlTagConstants.Ident)
            colXmlAttr.InnerText = sIdent
            xmlEnrtElement.Attributes.Append(colXmlAttr)

            sAircraftSerialNumber = xmlMainRequestElem.GetAttribute(XmlTagConstants.AcftSerNum)
            colXmlAttr = xmlEnrtRequest.CreateAttribute(XmlTagConstants.AcftSerNum)
            colXmlAttr.InnerText = sAircraftSerialNumber
            xmlEnrtElement.Attributes.Append(colXmlAttr)

            ' Each child element is created and appended whether or not the source has it, so the
            ' request always has the same set of children. For this element, a missing source is
            ' logged and its name is added to entityAttributes, leaving the new element empty.
            xmlTempElement = xmlEnrtRequest.CreateElement(XmlTagConstants.ElemStartDateTime)
            If basMain.xmlRequest.GetElementsByTagName(XmlTagConstants.ElemStartDateTime).Count > 0 Then
                xmlTempElement.InnerText = basMain.xmlRequest.GetElementsByTagName(XmlTagConstants.ElemStartDateTime)(0).InnerText
            Else
                basUdp.dbg.Log("Could not find element " & XmlTagConstants.ElemStartDateTime)
                entityAttributes.Add(XmlTagConstants.ElemStartDateTime)
            End If
            xmlEnrtElement.AppendChild(xmlTempElement)

            xmlTempElement = xmlEnrtRequest.CreateElement(XmlTagConstants.ElemLongitude)
            ' Longitude is copied only when the source exists and is not blank after trimming. The
            ' copy is uppercased but not trimmed. A missing longitude is neither logged nor added
            ' to entityAttributes.
            If basMain.xmlRequest.GetElementsByTagName(XmlTagConstants.ElemLongitude).Count > 0 AndAlso basMain.xmlRequest.GetElementsByTagName(XmlTagConstants.ElemLongitude)(0).InnerText.Trim <> String.Empty Then
                xmlTempElement.InnerText = basMain.xmlRequest.GetElementsByTagName(XmlTagConstants.ElemLongitude)(0).InnerText.ToUpper
            End If
            xmlEnrtElement.AppendChild(xmlTempElement)

            xmlTempElement = xmlEnrtRequest.CreateElement(XmlTagConstants.ElemLatitude)
            ' Latitude is copied unchanged when present. A missing latitude is not logged.
            If basMain.xmlRequest.GetElementsByTagName(XmlTagConstants.ElemLatitude).Count > 0 Then
                xmlTempElement.InnerText = basMain.xmlRequest.GetElementsByTagName(XmlTagConstants.ElemLatitude)(0).InnerText
            End If
            xmlEnrtElement.AppendChild(xmlTempElement)

            xmlTempElement = xmlEnrtRequest.CreateElement(XmlTagConstants.AcftElem.AcftGrossRamp)
            If basMain.xmlRequest.GetElementsByTagName(XmlTagConstants.AcftElem.AcftGrossRamp).Count > 0 Then
                ' Ramp weight is trimmed. Gross landing, gross weights, departure airport and
                ' piston values below are copied untrimmed, so surrounding whitespace reaches
                ' EnrouteParms for those.
                xmlTempElement.InnerText = basMain.xmlRequest.GetElementsByTagName(XmlTagConstants.AcftElem.AcftGrossRamp)(0).InnerText.Trim()
            Else
                basUdp.dbg.Log("Could not find element " & XmlTagConstants.AcftElem.AcftGrossRamp)
                entityAttributes.Add(XmlTagConstants.AcftElem.AcftGrossRamp)
            End If
            xmlEnrtElement.AppendChild(xmlTempElement)

            xmlTempElement = xmlEnrtRequest.CreateElement(XmlTagConstants.AcftElem.AcftGrossLanding)
            If basMain.xmlRequest.GetElementsByTagName(XmlTagConstants.AcftElem.AcftGrossLanding).Count > 0 Then
                xmlTempElement.InnerText = basMain.xmlRequest.GetElementsByTagName(XmlTagConstants.AcftElem.AcftGrossLanding)(0).InnerText
            Else
                basUdp.dbg.Log("Could not find element " & XmlTagConstants.AcftElem.AcftGrossLanding)
                entityAttributes.Add(XmlTagConstants.AcftElem.AcftGrossLanding)
            End If
            xmlEnrtElement.AppendChild(xmlTempElement)

            xmlTempElement = xmlEnrtRequest.CreateElement(XmlTagConstants.AcftElem.AcftGrossWts)
            If basMain.xmlRequest.GetElementsByTagName(XmlTagConstants.AcftElem.AcftGrossWts).Count > 0 Then
                xmlTempElement.InnerText = basMain.xmlRequest.GetElementsByTagName(XmlTagConstants.AcftElem.AcftGrossWts)(0).InnerText
            Else
                basUdp.dbg.Log("Could not find element " & XmlTagConstants.AcftElem.AcftGrossWts)
                entityAttributes.Add(XmlTagConstants.AcftElem.AcftGrossWts)
            End If
            xmlEnrtElement.AppendChild(xmlTempElement)

            xmlTempElement = xmlEnrtRequest.CreateElement(XmlTagConstants.AcftElem.AcftLimitMrtw)
            If basMain.xmlRequest.GetElementsByTagName(XmlTagConstants.AcftElem.AcftLimitMrtw).Count > 0 Then
                xmlTempElement.InnerText = basMain.xmlRequest.GetElementsByTagName(XmlTagConstants.AcftElem.AcftLimitMrtw)(0).InnerText.Trim()
            Else
                basUdp.dbg.Log("Could not find element " & XmlTagConstants.AcftElem.AcftLimitMrtw)
                entityAttributes.Add(XmlTagConstants.AcftElem.AcftLimitMrtw)
            End If
            xmlEnrtElement.AppendChild(xmlTempElement)

            xmlTempElement = xmlEnrtRequest.CreateElement(XmlTagConstants.AcftElem.AcftLimitMrlw)
            If basMain.xmlRequest.GetElementsByTagName(XmlTagConstants.AcftElem.AcftLimitMrlw).Count > 0 Then
                xmlTempElement.InnerText = basMain.xmlRequest.GetElementsByTagName(XmlTagConstants.AcftElem.AcftLimitMrlw)(0).InnerText.Trim()
            Else
                basUdp.dbg.Log("Could not find element " & XmlTagConstants.AcftElem.AcftLimitMrlw)
                entityAttributes.Add(XmlTagConstants.AcftElem.AcftLimitMrlw)
            End If
            xmlEnrtElement.AppendChild(xmlTempElement)

            xmlTempElement = xmlEnrtRequest.CreateElement(XmlTagConstants.AirportArr)
            If basMain.xmlRequest.GetElementsByTagName(XmlTagConstants.AirportArr).Count > 0 Then
                xmlTempElement.InnerText = basMain.xmlRequest.GetElementsByTagName(XmlTagConstants.AirportArr)(0).InnerText.Trim()
            Else
                basUdp.dbg.Log("Could not find element " & XmlTagConstants.AirportArr)
                entityAttributes.Add(XmlTagConstants.AirportArr)
            End If
            xmlEnrtElement.AppendChild(xmlTempElement)

            xmlTempElement = xmlEnrtRequest.CreateElement(XmlTagConstants.AirportDep)
            If basMain.xmlRequest.GetElementsByTagName(XmlTagConstants.AirportDep).Count > 0 Then
                xmlTempElement.InnerText = basMain.xmlRequest.GetElementsByTagName(XmlTagConstants.AirportDep)(0).InnerText
            Else
                basUdp.dbg.Log("Could not find element " & XmlTagConstants.AirportDep)
                entityAttributes.Add(XmlTagConstants.AirportDep)
            End If
            xmlEnrtElement.AppendChild(xmlTempElement)

            xmlTempElement = xmlEnrtRequest.CreateElement(XmlTagConstants.AcftElem.AcftPiston)
            If basMain.xmlRequest.GetElementsByTagName(XmlTagConstants.AcftElem.AcftPiston).Count > 0 Then
                xmlTempElement.InnerText = basMain.xmlRequest.GetElementsByTagName(XmlTagConstants.AcftElem.AcftPiston)(0).InnerText
            Else
                basUdp.dbg.Log("Could not find element " & XmlTagConstants.AcftElem.AcftPiston)
                entityAttributes.Add(XmlTagConstants.AcftElem.AcftPiston)
            End If
            xmlEnrtElement.AppendChild(xmlTempElement)

            xmlTempElement = xmlEnrtRequest.CreateElement(XmlTagConstants.ElemRadiosoundingWindDirn)
            If basMain.xmlRequest.GetElementsByTagName(XmlTagConstants.ElemRadiosoundingWindDirn).Count > 0 Then
                ' InnerXml is used instead of InnerText so any nested child markup under the wind
                ' direction element is carried across intact. A missing source leaves the element
                ' empty without logging.
                xmlTempElement.InnerXml = basMain.xmlRequest.GetElementsByTagName(XmlTagConstants.ElemRadiosoundingWindDirn)(0).InnerXml
            End If
            xmlEnrtElement.AppendChild(xmlTempElement)

            xmlTempElement = xmlEnrtRequest.CreateElement(XmlTagConstants.ElemRadiosoundingWindSpeed)
            If basMain.xmlRequest.GetElementsByTagName(XmlTagConstants.ElemRadiosoundingWindSpeed).Count > 0 Then
                ' Same InnerXml copy for wind speed, also with no log when the source is missing.
                xmlTempElement.InnerXml = basMain.xmlRequest.GetElementsByTagName(XmlTagConstants.ElemRadiosoundingWindSpeed)(0).InnerXml
            End If
            xmlEnrtElement.AppendChild(xmlTempElement)


            'Set xmlRoot grandchild name dependent on aircraft subtype number
            Dim rootChildForWindLayer As String = XmlTagConstants.RootChildForWindLayer_AcftSubTypeLessThanEight
            ' Picks the wind layer tag from the subtype. For example, "9" or "8" selects the
            ' EightOrMore name, and "7" keeps the LessThanEight default. An empty or non-numeric
            ' value such as "A3" fails IsNumeric, is logged and keeps the default.
            If IsNumeric(sAircraftSubType) AndAlso CType(sAircraftSubType, Integer) >= 8 Then
                rootChildForWindLayer = XmlTagConstants.RootChildForWindLayer_AcftSubTypeEightOrMore
            ElseIf Not IsNumeric(sAircraftSubType) Then
                'Unexpected aircraft subtype number
                basUdp.dbg.Log("Non numeric value for aircraft subtype : ")
                '   this will use the default, WindLayer
            End If

            '<WindLayers> / <WindLayer>
            xmlTempElement = xmlEnrtRequest.CreateElement(rootChildForWindLayer)
            ' Only the selected tag name is looked up. If the source holds the other variant, this
            ' element stays empty.
            If basMain.xmlRequest.GetElementsByTagName(rootChildForWindLayer).Count > 0 Then
                xmlTempElement.InnerXml = basMain.xmlRequest.GetElementsByTagName(rootChildForWindLayer)(0).InnerXml
            End If
            xmlEnrtElement.AppendChild(xmlTempElement)

            ' The root is attached to the document only after all children are added, so OuterXml
            ' contains the complete request.
            xmlEnrtRequest.AppendChild(xmlEnrtElement)
            ' EnrouteParms returns a Boolean. When it returns False, btnDone keeps whatever state
            ' it already had.
            If EnrouteParms(EagleInteropServices.FormModes.Show, xmlEnrtRequest.OuterXml) Then
                'Wait until all benchmarks are complete before enabling btnDone

                If AcceptanceRequirement = AcceptanceRequirements.TakeoffAndLanding Then

                    ' Done stays disabled unless both sides pass. Landing passes through
                    ' bSuccessfulLanding or a numeric txtLimitMrlw, and takeoff through
                    ' bSuccessfulTakeoff or a numeric txtLimitMrtw. For example, takeoff succeeded
                    ' but no landing flag and txtLimitMrlw "abc" leaves Done disabled. Exit Try
                    ' jumps to Finally.
                    If Not ((bSuccessfulLanding OrElse IsNumeric(txtLimitMrlw.Text)) AndAlso (bSuccessfulTakeoff OrElse IsNumeric(txtLimitMrtw.Text))) Then
                        btnDone.Enabled = False
                        Exit Try
                    End If
                End If
                ' Reached under any other acceptance requirement, or when the TakeoffAndLanding
                ' check passes.
                btnDone.Enabled = True
            End If

        Catch ex As Exception
            ' Only the exception message is logged. btnDone is left unchanged and the user is
            ' asked to retry.
            basUdp.dbg.Log("EnrouteButtonClick Exception: ")
            basUdp.dbg.Log(ex.Message)
            MessageBox.Show("Encountered a problem while processing the Enroute Button. Please try again.", "Problem in Enroute processing", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Try
        Finally
            ' Runs on success, failure or exception, so the form is returned to normal size and
            ' focus after the enroute window closes. TopMost is forced only when not running
            ' stand-alone.
            Me.WindowState = FormWindowState.Normal
            If Not IsStandAlone Then Me.TopMost = True
            Me.BringToFront()
            Me.Activate()
        End Try

    End Sub

    ''' <summary>
    ''' Runs the landing calculation in Show mode, then decides btnDone from its result and the
    ''' takeoff state.
    ''' </summary>
    Private Sub btnLanding_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLanding.Click

        Try

            ' A True result counts as the landing side being satisfied, so only the takeoff side
            ' is checked below.
            If CalcLanding(EagleInteropServices.FormModes.Show) Then
                'Wait until all benchmarks are complete before enabling btnDone


                ' Only enable DONE if the other window has been completed


                If AcceptanceRequirement = AcceptanceRequirements.TakeoffAndLanding Then

                    ' Takeoff counts as satisfied by its success flag, a numeric txtLimitMrtw, or
                    ' a disabled btnTakeoff. A disabled takeoff button is a route the Enroute
                    ' handler does not accept.
                    If bSuccessfulTakeoff OrElse IsNumeric(txtLimitMrtw.Text) _
                        OrElse Not btnTakeoff.Enabled Then

                        btnDone.Enabled = True
                    Else
                        btnDone.Enabled = False
                    End If
                Else
                    ' With any requirement other than TakeoffAndLanding, a successful landing
                    ' calculation alone enables Done.
                    btnDone.Enabled = True
                End If
            Else
                ' On a False result, Done is disabled only when btnLanding.Tag is Nothing under
                ' TakeoffAndLanding. A non-Nothing Tag or another requirement leaves Done as it
                ' was.
                If btnLanding.Tag Is Nothing AndAlso AcceptanceRequirement = AcceptanceRequirements.TakeoffAndLanding Then btnDone.Enabled = False
            End If

        Catch ex As Exception
            ' The exception is logged and reported, leaving btnDone unchanged.
            basUdp.dbg.Log("btnLanding_Click Exception: ")
            basUdp.dbg.Log(ex.Message)
            MessageBox.Show("Encountered a problem while processing the Landing Button. Please try again.", "Problem in Landing processing", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Unlike the Enroute handler, this also forces the form visible before restoring its
            ' window state and activating it. It does not call BringToFront.
            Me.Visible = True
            Me.WindowState = FormWindowState.Normal
            If Not IsStandAlone Then Me.TopMost = True
            Me.Activate()
        End Try

    End Sub

End Class
