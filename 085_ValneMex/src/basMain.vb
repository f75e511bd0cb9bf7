' Receives XML requests from a TCP connection, works out which single request tag each message
' carries, and routes it either to the modal main form or to one of that form's handler methods,
' writing the handler's reply back on the same connection. TcpAfterReceive does the routing and
' keeps the parsed document in xmlRequest and its numeric Seq attribute in SEQ, both shared module
' state. Before it dispatches, it calls LoadRIF, which places the encoded settings file in the
' common application data folder if needed and decodes it into the database server list, customer
' code, active profile and source options. IsMainActive gates everything: once the user interface
' has been opened, later requests are only logged. In stand-alone mode a connection must send an
' accepted Init before its other requests are served.
Imports System.IO

Module basMain
    ''' <summary>
    ''' One form instance is created when the module loads and is shared by every request, so any
    ''' state the handlers keep on it carries over from one request to the next.
    ''' </summary>
    Public fMain As frmMain = New frmMain()
    ''' <summary>
    ''' Set to True just before the main dialog is shown. While it is True, TcpAfterReceive logs and
    ''' drops every incoming request.
    ''' </summary>
    Public IsMainActive As Boolean = False
    ''' <summary>
    ''' Chooses the dispatch order in TcpAfterReceive. When True, Init is checked first and an
    ''' uninitialised connection gets a rejection reply. When False, DisplayUI is checked first, no
    ''' initialisation is required and the form is made TopMost.
    ''' </summary>
    Public IsStandAlone As Boolean = False
    Public WasInitialized As Boolean = False

    Public WithEvents udpMe As clsUdpServer
    Public WithEvents tcpMe As clsTcpServer
    Public WithEvents tcpClient As clsTcpServer
    ''' <summary>
    ''' Holds the last recognised request document, or Nothing when no known tag matched. Most fMain
    ''' handlers below are called with no document argument.
    ''' </summary>
    Public xmlRequest As System.Xml.XmlDocument
    ''' <summary>
    ''' Starts at -1 and changes only when a request carries a numeric Seq attribute. A missing or
    ''' non-numeric Seq leaves the previous request's value in place.
    ''' </summary>
    Public SEQ As Integer = -1
    ''' <summary>
    ''' One value per request kind. TcpAfterReceive picks it from the first known tag found in the
    ''' message and branches on it once parsing is done.
    ''' </summary>
    Private Enum FormActions
        None = 0
        Hidden
        Init
        DisplayUI
        TakeoffCalculation
        LandingCalculation
        EnrouteParameters
        EnrouteCalculation
        TakeoffLandingCalculation
        ReleaseData
        ReleaseSent
        RetrieveReport
        GetOewData
        ActiveRunways
    End Enum
    ''' <summary>
    ''' Filled by LoadRIF from the DB2SERVERS line of the settings file and passed to
    ''' GetCustSettings when the UI is displayed.
    ''' </summary>
    Private _dbServers As New List(Of String)
    ''' <summary>
    ''' Set once a copy of the local settings file has been attempted, so the copy is tried at most
    ''' once per process.
    ''' </summary>
    Private bTriedRifCopy As Boolean = False
    ''' <summary>
    ''' This value and the next three stay empty until LoadRIF finds their keys. They keep their
    ''' last value if a later load lacks the key, except CurrentConfig, which LoadRIF clears on each
    ''' call.
    ''' </summary>
    Public CurrentCustCode As String = String.Empty
    Public CurrentConfig As String = String.Empty
    Public CfpsRwySourceFormat As String = String.Empty
    Public MelCdlSourceOption As String = String.Empty


    ''' <summary>
    ''' Entry point for one received message. It parses data as XML, classifies it into a
    ''' FormActions value, stores the document and Seq, and refreshes settings through LoadRIF. It
    ''' then either opens the main dialog (DisplayUI) or calls the matching fMain handler and writes
    ''' its reply through tcp. Every exception is caught and logged, so the caller never sees a
    ''' failure.
    ''' </summary>
    Public Sub TcpAfterReceive(ByVal data As String, ByRef tcp As clsTcpData)
        Try
            Dim strUdp As String
            strUdp = data

            Dim Form_Action As FormActions = FormActions.None
            dbg.Log("Checking Main Request")

            ' An empty payload is logged and ignored before any parsing, so no reply is written.
            If strUdp = String.Empty Then
                dbg.Log("Empty String")
                Exit Sub
            End If

            ' Only one dialog session can run at a time. While the UI is open, every request,
            ' including calculation requests, falls through to the "Main Already Active" log.
            If Not IsMainActive Then
                Try
                    Dim xmlDoc As System.Xml.XmlDocument = New System.Xml.XmlDocument
                    dbg.Log(strUdp)
                    ' Malformed XML throws here and lands in the inner Catch, which only logs.
                    xmlDoc.LoadXml(strUdp)

                    ' The connection is handed to the form before dispatch, so whatever the form
                    ' does with TcpSvc refers to the connection of the current request.
                    fMain.TcpSvc = tcp

                    Dim elem As System.Xml.XmlElement = Nothing
                    If IsStandAlone Then
                        ' In stand-alone mode Init is tested before anything else, so a message
                        ' holding both Init and another tag is treated as Init.
                        If xmlDoc.GetElementsByTagName("Init").Count > 0 Then
                            dbg.Log("Init")
                            Form_Action = FormActions.Init
                            elem = xmlDoc.GetElementsByTagName("Init")(0)
                            ' GetAttribute returns an empty string for a missing attribute, which
                            ' IsNumeric rejects. For example, Seq="12" sets SEQ to 12, while
                            ' Seq="" keeps the old SEQ.
                            If IsNumeric(elem.GetAttribute("Seq")) Then
                                SEQ = elem.GetAttribute("Seq")
                            End If

                            xmlRequest = xmlDoc
                        ElseIf Not tcp.WasInitialized Then
                            Dim doc As System.Xml.XmlDocument = New System.Xml.XmlDocument
                            Dim docroot As System.Xml.XmlElement = Nothing
                            ' The reply root mirrors the name the client expects for each request
                            ' kind. For example, TakeoffLandingData is answered with TOLData,
                            ' LandingData with LdgData and EnrouteParmData with EnrobData.
                            If xmlDoc.GetElementsByTagName("DisplayUI").Count > 0 Then
                                docroot = doc.CreateElement("InitFail")
                                elem = xmlDoc.GetElementsByTagName("DisplayUI")(0)
                            ElseIf xmlDoc.GetElementsByTagName("TakeoffLandingData").Count > 0 Then
                                docroot = doc.CreateElement("TOLData")
                                elem = xmlDoc.GetElementsByTagName("TakeoffLandingData")(0)
                            ElseIf xmlDoc.GetElementsByTagName("TakeoffData").Count > 0 Then
                                docroot = doc.CreateElement("TakeoffData")
                                elem = xmlDoc.GetElementsByTagName("TakeoffData")(0)
                            ElseIf xmlDoc.GetElementsByTagName("LandingData").Count > 0 Then
                                docroot = doc.CreateElement("LdgData")
                                elem = xmlDoc.GetElementsByTagName("LandingData")(0)
                            ElseIf xmlDoc.GetElementsByTagName("EnrouteParmData").Count > 0 Then
                                docroot = doc.CreateElement("EnrobData")
                                elem = xmlDoc.GetElementsByTagName("EnrouteParmData")(0)
                            ElseIf xmlDoc.GetElementsByTagName("EnrouteData").Count > 0 Then
                                docroot = doc.CreateElement("EnrouteData")
                                elem = xmlDoc.GetElementsByTagName("EnrouteData")(0)
                            ElseIf xmlDoc.GetElementsByTagName("ReleaseData").Count > 0 Then
                                docroot = doc.CreateElement("ReleaseData")
                                elem = xmlDoc.GetElementsByTagName("ReleaseData")(0)
                            ElseIf xmlDoc.GetElementsByTagName("SentData").Count > 0 Then
                                docroot = doc.CreateElement("SentData")
                                elem = xmlDoc.GetElementsByTagName("SentData")(0)
                            ElseIf xmlDoc.GetElementsByTagName("RetrieveReport").Count > 0 Then
                                docroot = doc.CreateElement("Report")
                                elem = xmlDoc.GetElementsByTagName("RetrieveReport")(0)
                            ElseIf xmlDoc.GetElementsByTagName("GetOewData").Count > 0 Then
                                docroot = doc.CreateElement("OewData")
                                elem = xmlDoc.GetElementsByTagName("GetOewData")(0)
                            ElseIf xmlDoc.GetElementsByTagName("ActiveRunways").Count > 0 Then
                                docroot = doc.CreateElement("ActiveRunways")
                                elem = xmlDoc.GetElementsByTagName("ActiveRunways")(0)
                            End If
                            ' Seq carries the literal text "Req" here, not the numeric sequence of
                            ' the request.
                            Dim seqAttr As System.Xml.XmlAttribute = doc.CreateAttribute("Seq")
                            seqAttr.InnerText = "Req"
                            docroot.Attributes.Append(seqAttr)

                            Dim idAttr As System.Xml.XmlAttribute = doc.CreateAttribute("RequestId")
                            ' The request's RequestId is copied back so the client can match the
                            ' refusal to the request it sent. It is empty if the request had none.
                            idAttr.InnerText = elem.GetAttribute("RequestId")
                            docroot.Attributes.Append(idAttr)

                            Dim elemText As System.Xml.XmlElement = doc.CreateElement("Text")
                            elemText.InnerText = "Duplicate Acceptance requests are not allowed."
                            docroot.AppendChild(elemText)

                            doc.AppendChild(docroot)
                            ' The refusal is sent with True as the second Write argument, the same
                            ' value the Init path passes when initialisation fails.
                            If tcp.Write(doc.OuterXml, True) Then
                                dbg.Log("Message sent!")
                            Else
                                dbg.Log("Message NOT sent!")
                            End If
                            dbg.Log(doc.OuterXml)
                        ElseIf xmlDoc.GetElementsByTagName("DisplayUI").Count > 0 Then
                            dbg.Log("DisplayUI")
                            Form_Action = FormActions.DisplayUI
                            elem = xmlDoc.GetElementsByTagName("DisplayUI")(0)
                            If IsNumeric(elem.GetAttribute("Seq")) Then
                                SEQ = elem.GetAttribute("Seq")
                            End If

                            xmlRequest = xmlDoc
                        ElseIf xmlDoc.GetElementsByTagName("TakeoffLandingData").Count > 0 Then
                            dbg.Log("TakeoffLandingCalculation")
                            Form_Action = FormActions.TakeoffLandingCalculation
                            elem = xmlDoc.GetElementsByTagName("TakeoffLandingData")(0)
                            If IsNumeric(elem.GetAttribute("Seq")) Then
                                SEQ = elem.GetAttribute("Seq")
                            End If

                            xmlRequest = xmlDoc
                        ElseIf xmlDoc.GetElementsByTagName("TakeoffData").Count > 0 Then
                            dbg.Log("TakeoffCalculation")
                            Form_Action = FormActions.TakeoffCalculation
                            elem = xmlDoc.GetElementsByTagName("TakeoffData")(0)
                            If IsNumeric(elem.GetAttribute("Seq")) Then
                                SEQ = elem.GetAttribute("Seq")
                            End If

                            xmlRequest = xmlDoc
                        ElseIf xmlDoc.GetElementsByTagName("LandingData").Count > 0 Then
                            dbg.Log("LandingCalculation")
                            Form_Action = FormActions.LandingCalculation
                            elem = xmlDoc.GetElementsByTagName("LandingData")(0)
                            If IsNumeric(elem.GetAttribute("Seq")) Then
                                SEQ = elem.GetAttribute("Seq")
                            End If

                            xmlRequest = xmlDoc
                        ElseIf xmlDoc.GetElementsByTagName("EnrouteParmData").Count > 0 Then
                            dbg.Log("EnrouteParameters")
                            Form_Action = FormActions.EnrouteParameters
                            elem = xmlDoc.GetElementsByTagName("EnrouteParmData")(0)
                            If IsNumeric(elem.GetAttribute("Seq")) Then
                                SEQ = elem.GetAttribute("Seq")
                            End If

                            xmlRequest = xmlDoc
                        ElseIf xmlDoc.GetElementsByTagName("EnrouteData").Count > 0 Then
                            dbg.Log("EnrouteCalculation")
                            Form_Action = FormActions.EnrouteCalculation
                            elem = xmlDoc.GetElementsByTagName("EnrouteData")(0)
                            If IsNumeric(elem.GetAttribute("Seq")) Then
                                SEQ = elem.GetAttribute("Seq")
                            End If

                            xmlRequest = xmlDoc
                        ElseIf xmlDoc.GetElementsByTagName("ReleaseData").Count > 0 Then
                            dbg.Log("ReleaseData")
                            Form_Action = FormActions.ReleaseData
                            elem = xmlDoc.GetElementsByTagName("ReleaseData")(0)
                            If IsNumeric(elem.GetAttribute("Seq")) Then
                                SEQ = elem.GetAttribute("Seq")
                            End If

                            xmlRequest = xmlDoc
                        ElseIf xmlDoc.GetElementsByTagName("SentData").Count > 0 Then
                            dbg.Log("ReleaseSent")
                            Form_Action = FormActions.ReleaseSent
                            elem = xmlDoc.GetElementsByTagName("SentData")(0)
                            If IsNumeric(elem.GetAttribute("Seq")) Then
                                SEQ = elem.GetAttribute("Seq")
                            End If

                            xmlRequest = xmlDoc
                        ElseIf xmlDoc.GetElementsByTagName("RetrieveReport").Count > 0 Then
                            dbg.Log("RetrieveReport")
                            Form_Action = FormActions.RetrieveReport
                            elem = xmlDoc.GetElementsByTagName("RetrieveReport")(0)
                            If IsNumeric(elem.GetAttribute("Seq")) Then
                                SEQ = elem.GetAttribute("Seq")
                            End If

                            xmlRequest = xmlDoc
                        ElseIf xmlDoc.GetElementsByTagName("GetOewData").Count > 0 Then
                            dbg.Log("GetOewData")
                            Form_Action = FormActions.GetOewData
                            elem = xmlDoc.GetElementsByTagName("GetOewData")(0)
                            If IsNumeric(elem.GetAttribute("Seq")) Then
                                SEQ = elem.GetAttribute("Seq")
                            End If

                            xmlRequest = xmlDoc
                        ElseIf xmlDoc.GetElementsByTagName("ActiveRunways").Count > 0 Then
                            dbg.Log("ActiveRunways")
                            Form_Action = FormActions.ActiveRunways
                            elem = xmlDoc.GetElementsByTagName("ActiveRunways")(0)
                            If IsNumeric(elem.GetAttribute("Seq")) Then
                                SEQ = elem.GetAttribute("Seq")
                            End If

                            xmlRequest = xmlDoc
                        Else
                            dbg.Log("None")
                            Form_Action = FormActions.None
                            xmlRequest = Nothing
                        End If
                    Else
                        ' Outside stand-alone mode, DisplayUI wins over Init when both tags are
                        ' present, and no initialisation check is made.
                        If xmlDoc.GetElementsByTagName("DisplayUI").Count > 0 Then
                            dbg.Log("DisplayUI")
                            Form_Action = FormActions.DisplayUI
                            elem = xmlDoc.GetElementsByTagName("DisplayUI")(0)
                            If IsNumeric(elem.GetAttribute("Seq")) Then
                                SEQ = elem.GetAttribute("Seq")
                            End If

                            xmlRequest = xmlDoc
                        ElseIf xmlDoc.GetElementsByTagName("Init").Count > 0 Then
                            dbg.Log("Init")
                            Form_Action = FormActions.Init
                            elem = xmlDoc.GetElementsByTagName("Init")(0)
                            If IsNumeric(elem.GetAttribute("Seq")) Then
                                SEQ = elem.GetAttribute("Seq")
                            End If

                            xmlRequest = xmlDoc
                        ElseIf xmlDoc.GetElementsByTagName("TakeoffLandingData").Count > 0 Then
                            dbg.Log("TakeoffLandingCalculation")
                            Form_Action = FormActions.TakeoffLandingCalculation
                            elem = xmlDoc.GetElementsByTagName("TakeoffLandingData")(0)
                            If IsNumeric(elem.GetAttribute("Seq")) Then
                                SEQ = elem.GetAttribute("Seq")
                            End If

                            xmlRequest = xmlDoc
                        ElseIf xmlDoc.GetElementsByTagName("TakeoffData").Count > 0 Then
                            dbg.Log("TakeoffCalculation")
                            Form_Action = FormActions.TakeoffCalculation
                            elem = xmlDoc.GetElementsByTagName("TakeoffData")(0)
                            If IsNumeric(elem.GetAttribute("Seq")) Then
                                SEQ = elem.GetAttribute("Seq")
                            End If

                            xmlRequest = xmlDoc
                        ElseIf xmlDoc.GetElementsByTagName("LandingData").Count > 0 Then
                            dbg.Log("LandingCalculation")
                            Form_Action = FormActions.LandingCalculation
                            elem = xmlDoc.GetElementsByTagName("LandingData")(0)
                            If IsNumeric(elem.GetAttribute("Seq")) Then
                                SEQ = elem.GetAttribute("Seq")
                            End If

                            xmlRequest = xmlDoc
                        ElseIf xmlDoc.GetElementsByTagName("EnrouteParmData").Count > 0 Then
                            dbg.Log("EnrouteParameters")
                            Form_Action = FormActions.EnrouteParameters
                            elem = xmlDoc.GetElementsByTagName("EnrouteParmData")(0)
                            If IsNumeric(elem.GetAttribute("Seq")) Then
                                SEQ = elem.GetAttribute("Seq")
                            End If

                            xmlRequest = xmlDoc
                        ElseIf xmlDoc.GetElementsByTagName("EnrouteData").Count > 0 Then
                            dbg.Log("EnrouteCalculation")
                            Form_Action = FormActions.EnrouteCalculation
                            elem = xmlDoc.GetElementsByTagName("EnrouteData")(0)
                            If IsNumeric(elem.GetAttribute("Seq")) Then
                                SEQ = elem.GetAttribute("Seq")
                            End If

                            xmlRequest = xmlDoc
                        ElseIf xmlDoc.GetElementsByTagName("ReleaseData").Count > 0 Then
                            dbg.Log("ReleaseData")
                            Form_Action = FormActions.ReleaseData
                            elem = xmlDoc.GetElementsByTagName("ReleaseData")(0)
                            If IsNumeric(elem.GetAttribute("Seq")) Then
                                SEQ = elem.GetAttribute("Seq")
                            End If

                            xmlRequest = xmlDoc
                        ElseIf xmlDoc.GetElementsByTagName("SentData").Count > 0 Then
                            dbg.Log("ReleaseSent")
                            Form_Action = FormActions.ReleaseSent
                            elem = xmlDoc.GetElementsByTagName("SentData")(0)
                            If IsNumeric(elem.GetAttribute("Seq")) Then
                                SEQ = elem.GetAttribute("Seq")
                            End If

                            xmlRequest = xmlDoc
                        ElseIf xmlDoc.GetElementsByTagName("RetrieveReport").Count > 0 Then
                            dbg.Log("RetrieveReport")
                            Form_Action = FormActions.RetrieveReport
                            elem = xmlDoc.GetElementsByTagName("RetrieveReport")(0)
                            If IsNumeric(elem.GetAttribute("Seq")) Then
                                SEQ = elem.GetAttribute("Seq")
                            End If

                            xmlRequest = xmlDoc
                        ElseIf xmlDoc.GetElementsByTagName("GetOewData").Count > 0 Then
                            dbg.Log("GetOewData")
                            Form_Action = FormActions.GetOewData
                            elem = xmlDoc.GetElementsByTagName("GetOewData")(0)
                            If IsNumeric(elem.GetAttribute("Seq")) Then
                                SEQ = elem.GetAttribute("Seq")
                            End If

                            xmlRequest = xmlDoc
                        ElseIf xmlDoc.GetElementsByTagName("ActiveRunways").Count > 0 Then
                            dbg.Log("ActiveRunways")
                            Form_Action = FormActions.ActiveRunways
                            elem = xmlDoc.GetElementsByTagName("ActiveRunways")(0)
                            If IsNumeric(elem.GetAttribute("Seq")) Then
                                SEQ = elem.GetAttribute("Seq")
                            End If

                            xmlRequest = xmlDoc
                        Else
                            dbg.Log("None")
                            Form_Action = FormActions.None
                            xmlRequest = Nothing
                        End If
                    End If

                    ' Load RIF here
                    LoadRIF(False)

                    If Form_Action = FormActions.DisplayUI Then
                        Dim vRow As DataRow = Nothing
                        ' Customer settings are looked up by the text of the first CompanyCode
                        ' element anywhere in the request, using the server list LoadRIF has just
                        ' filled. A request without CompanyCode throws here and is logged by the
                        ' inner Catch.
                        vRow = fMain.GetCustSettings(xmlDoc.GetElementsByTagName("CompanyCode")(0).InnerText, _dbServers)

                        ' With no settings row, all three features default to shown.
                        Dim bShowMrtw As Boolean = True
                        Dim bShowMrlw As Boolean = True
                        Dim bShowEnroute As Boolean = True
                        If Not IsNothing(vRow) Then
                            ' Only an exact "Y" enables a feature. Any other value, such as "y" or
                            ' blank, hides it.
                            bShowMrtw = ((vRow("UseMrtw").ToString() = "Y"))
                            bShowMrlw = ((vRow("UseMrlw").ToString() = "Y"))
                            bShowEnroute = ((vRow("UseEnroute").ToString() = "Y"))
                        End If

                        ' Set before the dialog opens, so requests arriving while ShowDialog
                        ' blocks are dropped by the check at the top.
                        IsMainActive = True

                        If ((Not IsStandAlone)) Then
                            fMain.TopMost = True
                        End If

                        ' A hidden, minimised form without a taskbar entry is shown for the length
                        ' of the dialog and closed right after ShowDialog returns.
                        Dim viewHandler As Form = New Form
                        viewHandler.ShowInTaskbar = False
                        viewHandler.Visible = False
                        viewHandler.WindowState = FormWindowState.Minimized
                        viewHandler.Show()
                        ' The Ver attribute selects the element names to read. For example,
                        ' Ver="8" or higher reads limits from LimitData/Airport/Airport and tests
                        ' ReleaseData and ActiveRunways for the buttons. Ver="7" or a non-numeric
                        ' value keeps Airports/Airport/WaypointInfo, DisplayUI and ReleaseData.
                        Dim sVer As String = elem.GetAttribute("Ver")
                        Dim vslFormatsElement As String = "DisplayUI"
                        Dim limitDataParent As String = "Airports"
                        Dim limitDataChildNode As String = "Airport"
                        Dim waypointChildNode As String = "WaypointInfo"
                        Dim cfpsRwyElement As String = "ReleaseData"
                        If (IsNumeric(sVer) AndAlso (CInt(sVer) >= 8)) Then
                            vslFormatsElement = "ReleaseData"
                            limitDataParent = "LimitData"
                            limitDataChildNode = "Airport"
                            waypointChildNode = "Airport"
                            cfpsRwyElement = "ActiveRunways"
                        End If

                        ' Origin and destination codes are shown in upper case, or blanked when
                        ' absent, so nothing from an earlier session remains.
                        If xmlDoc.GetElementsByTagName("OriginApCode").Count > 0 Then
                            fMain.lblLimitApCodeOrigin.Text = xmlDoc.GetElementsByTagName("OriginApCode")(0).InnerText.ToUpper()
                        Else
                            fMain.lblLimitApCodeOrigin.Text = String.Empty
                        End If

                        If xmlDoc.GetElementsByTagName("DestinationApCode").Count > 0 Then
                            fMain.lblLimitApCodeDest.Text = xmlDoc.GetElementsByTagName("DestinationApCode")(0).InnerText.ToUpper()
                        Else
                            fMain.lblLimitApCodeDest.Text = String.Empty
                        End If

                        ' The takeoff-limit box starts hidden and empty. Its wait image is shown
                        ' only if the feature is enabled for the customer.
                        fMain.txtLimitMrtw.Text = String.Empty
                        fMain.txtLimitMrtw.Visible = False
                        If (bShowMrtw) Then
                            fMain.imgWaitMrtw.Visible = True
                        End If

                        fMain.txtLimitMrlw.Text = String.Empty
                        fMain.txtLimitMrlw.Visible = False
                        If (bShowMrlw) Then
                            fMain.imgWaitMrlw.Visible = True
                        End If


                        ' Every alternate and refile slot is cleared and hidden first. Only slots
                        ' filled by the loop below get a code and a wait image.
                        fMain.lblLimitApCodeToAlt.Text = String.Empty
                        fMain.txtLimitMrlwToAlt.Visible = False

                        fMain.lblLimitApCodeAlt1.Text = String.Empty
                        fMain.txtLimitMrlwAlt1.Visible = False

                        fMain.lblLimitApCodeAlt2.Text = String.Empty
                        fMain.txtLimitMrlwAlt2.Visible = False


                        fMain.lblLimitApCodeRefileDest.Text = String.Empty
                        fMain.txtLimitMrlwRefileDest.Visible = False

                        fMain.lblLimitApCodeRefileAlt1.Text = String.Empty
                        fMain.txtLimitMrlwRefileAlt1.Visible = False

                        fMain.lblLimitApCodeRefileAlt2.Text = String.Empty
                        fMain.txtLimitMrlwRefileAlt2.Visible = False


                        fMain.imgWaitMrlwToAlt.Visible = False

                        fMain.imgWaitMrlwAlt1.Visible = False

                        fMain.imgWaitMrlwAlt2.Visible = False

                        fMain.imgWaitMrlwRefileDest.Visible = False

                        fMain.imgWaitMrlwRefileAlt1.Visible = False

                        fMain.imgWaitMrlwRefileAlt2.Visible = False

                        ' Only the first limit parent and its first child airport element are
                        ' read. Any further ones are ignored.
                        If (xmlDoc.GetElementsByTagName(limitDataParent).Count > 0) Then

                            Dim oLimitDataElement As System.Xml.XmlElement = CType(xmlDoc.GetElementsByTagName(limitDataParent)(0), System.Xml.XmlElement)
                            If (oLimitDataElement.GetElementsByTagName(limitDataChildNode).Count > 0) Then

                                Dim oLimitAirportsElement As System.Xml.XmlElement = CType(oLimitDataElement.GetElementsByTagName(limitDataChildNode)(0), System.Xml.XmlElement)
                                ' GetElementsByTagName searches all descendants, so matching nodes
                                ' at any depth under that element are visited in document order.
                                For Each oLimitNode As System.Xml.XmlElement In oLimitAirportsElement.GetElementsByTagName(waypointChildNode)
                                    ' The type is lower-cased, so "TOL" and "tol" both match the
                                    ' cases below.
                                    Dim sApType As String = oLimitNode.GetAttribute("AirportType").ToLower()
                                    Dim sApCode As String = String.Empty

                                    If (oLimitNode.GetElementsByTagName("AirportTypeCode").Count > 0) Then
                                        sApCode = oLimitNode.GetElementsByTagName("AirportTypeCode")(0).InnerText
                                    End If

                                    ' Nodes with a missing or blank AirportTypeCode are skipped
                                    ' and leave their slot empty.
                                    If sApCode.Trim() <> String.Empty Then
                                        ' Each recognised type writes its trimmed code into one
                                        ' fixed label slot. A second node of the same type
                                        ' overwrites the first. Unknown types are ignored.
                                        Select Case sApType
                                            Case "tol"
                                                If (xmlDoc.GetElementsByTagName(limitDataParent).Count > 0) Then
                                                    fMain.lblLimitApCodeToAlt.Text = sApCode.Trim()
                                                    If (bShowMrlw) Then
                                                        fMain.imgWaitMrlwToAlt.Visible = True
                                                    End If

                                                End If

                                            Case "poi"
                                                If (xmlDoc.GetElementsByTagName(limitDataParent).Count > 0) Then
                                                    fMain.lblLimitApCodeAlt1.Text = sApCode.Trim()
                                                    If (bShowMrlw) Then
                                                        fMain.imgWaitMrlwAlt1.Visible = True
                                                    End If
                                                End If


                                            Case "alt1"
                                                If (xmlDoc.GetElementsByTagName(limitDataParent).Count > 0) Then
                                                    fMain.lblLimitApCodeAlt2.Text = sApCode.Trim()
                                                    If (bShowMrlw) Then
                                                        fMain.imgWaitMrlwAlt2.Visible = True
                                                    End If
                                                End If

                                            Case "alt2"
                                                If (xmlDoc.GetElementsByTagName(limitDataParent).Count > 0) Then
                                                    fMain.lblLimitApCodeRefileDest.Text = sApCode.Trim()
                                                    If (bShowMrlw) Then
                                                        fMain.imgWaitMrlwRefileDest.Visible = True
                                                    End If
                                                End If

                                            Case "refilealt1"
                                                If (xmlDoc.GetElementsByTagName(limitDataParent).Count > 0) Then
                                                    fMain.lblLimitApCodeRefileAlt1.Text = sApCode.Trim()
                                                    If (bShowMrlw) Then
                                                        fMain.imgWaitMrlwRefileAlt1.Visible = True
                                                    End If
                                                End If

                                            Case "refilealt2"
                                                If (xmlDoc.GetElementsByTagName(limitDataParent).Count > 0) Then
                                                    fMain.lblLimitApCodeRefileAlt2.Text = sApCode.Trim()
                                                    If (bShowMrlw) Then
                                                        fMain.imgWaitMrlwRefileAlt2.Visible = True
                                                    End If

                                                End If

                                        End Select

                                    End If
                                Next
                            End If
                        End If
                        ' Takeoff is enabled only when the customer uses it and the
                        ' version-dependent formats element is present. For example, Ver="8"
                        ' without a ReleaseData element disables it.
                        If (bShowMrtw) Then
                            If (xmlDoc.GetElementsByTagName(vslFormatsElement).Count > 0) Then
                                fMain.btnTakeoff.Enabled = True
                            Else
                                fMain.btnTakeoff.Enabled = False
                            End If
                        Else
                            fMain.btnTakeoff.Enabled = False
                        End If
                        ' Landing needs both the customer flag and the limit parent element, the
                        ' same element that fed the airport loop above.
                        If (bShowMrlw) Then
                            If (xmlDoc.GetElementsByTagName(limitDataParent).Count > 0) Then
                                fMain.btnLanding.Enabled = True
                            Else
                                fMain.btnLanding.Enabled = False
                            End If
                        Else
                            fMain.btnLanding.Enabled = False
                        End If
                        ' Enroute needs the customer flag and the version-dependent runway source
                        ' element.
                        If (bShowEnroute) Then
                            If (xmlDoc.GetElementsByTagName(cfpsRwyElement).Count > 0) Then
                                fMain.btnEnroute.Enabled = True
                            Else
                                fMain.btnEnroute.Enabled = False
                            End If
                        Else
                            fMain.btnEnroute.Enabled = False
                        End If

                        ' When takeoff and landing limits are both off and only enroute is on, the
                        ' form's acceptance requirement is set to None.
                        If (Not bShowMrtw AndAlso Not bShowMrlw) Then
                            If (bShowEnroute) Then
                                fMain.AcceptanceRequirement = frmMain.AcceptanceRequirements.None
                            End If
                        End If

                        ' ShowDialog blocks this call until the user closes the form, and the
                        ' message loop keeps running in the meantime.
                        fMain.ShowDialog()
                        viewHandler.Close()
                        viewHandler = Nothing
                    ElseIf Form_Action = FormActions.Init Then
                        ' Each handler's reply goes back over the request's connection, as
                        ' AdInterface.Execute returns it to its caller. A processed Init keeps the
                        ' connection open and lets it send the other requests.
                        Dim reply As String = fMain.InitIn()
                        ' The Init reply marks the connection as initialised only if it contains
                        ' the PROCESSED value wrapped in double quotes. That flag then decides the
                        ' second Write argument and whether later requests from this connection
                        ' are refused.
                        tcp.WasInitialized = reply.Contains("""" & VALUES.PROCESSED & """")
                        tcp.Write(reply, Not tcp.WasInitialized)
                    ElseIf Form_Action = FormActions.TakeoffCalculation Then
                        Dim reply As String = String.Empty
                        ' The handler gets an empty first argument. The string passed as its
                        ' second argument is what gets written back.
                        fMain.TCalcIn("", reply)
                        tcp.Write(reply)
                    ElseIf Form_Action = FormActions.LandingCalculation Then
                        Dim reply As String = String.Empty
                        fMain.LCalcIn("", reply)
                        tcp.Write(reply)
                    ElseIf Form_Action = FormActions.TakeoffLandingCalculation Then
                        ' The remaining handlers return their reply text directly, and it is
                        ' written to the requesting connection unchanged.
                        tcp.Write(fMain.CalcIn())
                    ElseIf Form_Action = FormActions.EnrouteParameters Then
                        tcp.Write(fMain.EParmsIn())
                    ElseIf Form_Action = FormActions.EnrouteCalculation Then
                        tcp.Write(fMain.ECalcIn())
                    ElseIf Form_Action = FormActions.ReleaseData Then
                        tcp.Write(fMain.ReleaseDataIn())
                    ElseIf Form_Action = FormActions.ReleaseSent Then
                        tcp.Write(fMain.ReleaseSentIn())
                    ElseIf Form_Action = FormActions.RetrieveReport Then
                        tcp.Write(fMain.RetrieveReportIn())
                    ElseIf Form_Action = FormActions.GetOewData Then
                        ' No reply is written here for GetOewData. A False result just leaves the
                        ' method early.
                        If Not fMain.GetOewDataIn() Then Exit Sub
                    ElseIf Form_Action = FormActions.ActiveRunways Then
                        ' The result of ARIn is not written back by this method.
                        fMain.ARIn()
                    End If

                Catch ex As Exception
                    ' This Catch only logs, so a failed parse or handler gives the client no reply
                    ' from this method.
                    dbg.Log(ex.Message)
                End Try
            Else
                ' IsMainActive is checked before the message is parsed, so a request received
                ' while the UI is open is dropped without any reply.
                dbg.Log("Main Already Active")
            End If
        Catch ex2 As Exception
            dbg.Log("Error in Main Request")
            dbg.Log(ex2.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Ensures the encoded settings file exists in the common application data folder, then decodes
    ''' it and fills _dbServers, CurrentConfig, CurrentCustCode, CfpsRwySourceFormat and
    ''' MelCdlSourceOption. logContents adds the decoded text and a server count to the log. Every
    ''' exception is caught inside, so callers are never interrupted.
    ''' </summary>
    Public Function LoadRIF(ByVal logContents As Boolean) As Boolean
        Try
            ' The copy step runs only until a copy has been attempted once. After that, each call
            ' goes straight to reading the file.
            If Not (bTriedRifCopy) Then


                ' Copying happens only when the common file is missing and a source file exists
                ' next to the application.
                If Not (IO.File.Exists(My.Computer.FileSystem.CombinePath(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "ATRIFA.dat"))) Then


                    ' However, if its not there, look for one in the local directory
                    If (IO.File.Exists(My.Computer.FileSystem.CombinePath(My.Application.Info.DirectoryPath, "ATRIFW.dat"))) Then

                        ' The flag is set before the copy, so a failed copy is not retried on
                        ' later calls.
                        bTriedRifCopy = True
                        dbg.Log("Copy RIF From: " + My.Computer.FileSystem.CombinePath(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "ATRIFA.dat") + " - To: " + My.Computer.FileSystem.CombinePath(My.Application.Info.DirectoryPath, "ATRIFW.dat") + ".")
                        ' The target folder is created first so that File.Copy has a directory to
                        ' write into.
                        If Not (System.IO.Directory.Exists((My.Computer.FileSystem.CombinePath(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Pace")))) Then
                            Try
                                System.IO.Directory.CreateDirectory((My.Computer.FileSystem.CombinePath(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Pace")))
                                Try
                                    System.IO.Directory.CreateDirectory((My.Computer.FileSystem.CombinePath(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Pace")))

                                Catch exInner As Exception
                                    dbg.Log("Failed to create 'Pace' directory: " + (My.Computer.FileSystem.CombinePath(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Pace")))
                                    dbg.Log(exInner.Message)
                                End Try


                            Catch exOuter As Exception
                                dbg.Log("Failed to create 'Pace' directory: " + (My.Computer.FileSystem.CombinePath(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Pace")))
                                dbg.Log(exOuter.Message)
                            End Try
                        End If

                        Try
                            ' The file in the application folder is copied to the common
                            ' application data path that the reader below uses. File.Copy does not
                            ' overwrite, which matches the earlier check that the target is
                            ' missing.
                            System.IO.File.Copy(My.Computer.FileSystem.CombinePath(My.Application.Info.DirectoryPath, "ATRIFW.dat"), My.Computer.FileSystem.CombinePath(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "ATRIFA.dat"))
                        Catch ex As Exception
                            dbg.Log("Unable to copy to Cosolodated: ")
                            dbg.Log(ex.Message)
                        End Try
                    End If

                End If
            End If

        Catch ex2 As Exception

        End Try

        Try
            ' CurrentConfig is cleared on every load. The other settings keep their previous
            ' values when the file or their key is missing.
            CurrentConfig = String.Empty
            Dim localData As String = String.Empty
            ' A missing or unreadable file throws here. The Catch below logs it and leaves the
            ' earlier server list untouched.
            Dim fileData() As Byte = My.Computer.FileSystem.ReadAllBytes(My.Computer.FileSystem.CombinePath(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "ATRIFA.dat"))
            If Not (fileData Is Nothing) Then
                If fileData.Length > 0 Then
                    Dim i As Integer
                    Dim sLineData As String = String.Empty
                    For i = 0 To fileData.Length - 1
                        ' Each byte becomes the character with code 255 minus that byte. For
                        ' example, byte 0 yields code 255 and byte 255 yields code 0.
                        sLineData &= Chr(255 - fileData(i))
                    Next

                    If logContents Then
                        dbg.Log("sLineData: " + sLineData)
                    End If

                    ' Line feeds are removed first, so only the carriage return separates entries
                    ' when the text is split.
                    sLineData = sLineData.Replace(vbLf, "")

                    Dim x() As String = sLineData.Split(ControlChars.CrLf)
                    If x.Length > 0 Then
                        ' The server list is cleared only after the file has yielded data, so an
                        ' empty file keeps the previous list.
                        _dbServers.Clear()

                        For Each s As String In x

                            ' Keys are found anywhere in a line and tested in this order. A line
                            ' matching DB2SERVERS is not checked for the other keys.
                            If (s.IndexOf("DB2SERVERS") <> -1) Then
                                ' The server list is the text after the first comma, split on
                                ' semicolons, keeping each entry up to its own first comma. For
                                ' example, "DB2SERVERS,a,1;b,2" gives "a,1" and "b,2", which adds
                                ' "a" and "b".
                                Dim ds As String = s.Substring(s.IndexOf(",") + 1)
                                Dim sx() As String = ds.Split(";")
                                For Each xx As String In sx
                                    xx = xx.Substring(0, xx.IndexOf(","))
                                    _dbServers.Add(xx)

                                Next
                                If logContents Then
                                    dbg.Log("dbg.ServerCnt: " + CStr(_dbServers.Count) + " Servers")
                                End If
                            ElseIf s.IndexOf("ACTIVEPRF=") <> -1 Then
                                ' The value is everything after the key to the end of the line.
                                ' For example, "ACTIVEPRF=P1" sets CurrentConfig to "P1". The
                                ' three keys below are read the same way.
                                CurrentConfig = s.Substring(s.IndexOf("ACTIVEPRF=") + "ACTIVEPRF=".Length)
                            ElseIf s.IndexOf("CUST_CODE=") <> -1 Then
                                CurrentCustCode = s.Substring(s.IndexOf("CUST_CODE=") + "CUST_CODE=".Length)
                            ElseIf s.IndexOf("RELEASE_SOURCE=") <> -1 Then
                                CfpsRwySourceFormat = s.Substring(s.IndexOf("RELEASE_SOURCE=") + "RELEASE_SOURCE=".Length)
                            ElseIf s.IndexOf("MELCDL=") <> -1 Then
                                MelCdlSourceOption = s.Substring(s.IndexOf("MELCDL=") + "MELCDL=".Length)
                            End If
                        Next
                    End If
                End If
            End If

            If ((logContents)) Then
                dbg.Log("------------------------")
            End If

            ' The function returns False both after a normal load and after an error, so a failure
            ' shows up only in the log.
            Return False
        Catch ex2 As Exception
            dbg.Log("Error Loading RIF: ")
            dbg.Log(ex2.Message)
            Return False
        End Try
    End Function

End Module
