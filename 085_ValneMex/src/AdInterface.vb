' A COM-visible entry point that takes one XML request string per Execute call, picks an action
' from the first recognised command tag, and hands the work to methods on fMain. It returns their
' XML, or an FPResponse error document when the command is unknown or anything throws. Before it
' dispatches, each call rereads RIF.dat through LoadRIF. That refills _dbServers and the config
' fields, so the UI path can pass a fresh server list to fMain.GetCustSettings. Load is separate
' and only runs the EagleInteropServices constructor. The UI path differs from the others: it
' prepares the fMain controls, shows fMain modally and returns fMain.ResultsXML after the dialog
' closes.
Option Strict Off
Option Explicit On

Imports System.Xml
Imports System.IO
Imports System.IO.Stream
Imports System.Text
Imports System.Windows.Forms

''' <summary>
''' The three GUIDs in the attribute are the same strings as ClassId, InterfaceId and EventsId
''' below, so the COM class, interface and event identities stay in step with the published
''' constants.
''' </summary>
<ComClass("e8ae3ea7-fdcc-4800-afa1-3ab117c7ecc3", "e8ae3ea7-fdcc-4800-afa1-3ab117c7ecc4", "e8ae3ea7-fdcc-4800-afa1-3ab117c7ecc5")> _
Public Class AdInterface

    ''' <summary>
    ''' Internal routing value for Execute. Each recognised request tag maps to one member, and None
    ''' marks an unrecognised request, which leads to the error response.
    ''' </summary>
    Private Enum FormActions
        None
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

#Region "COM GUIDs"

    Public Const ClassId As String = "e8ae3ea7-fdcc-4800-afa1-3ab117c7ecc3"
    Public Const InterfaceId As String = "e8ae3ea7-fdcc-4800-afa1-3ab117c7ecc4"
    Public Const EventsId As String = "e8ae3ea7-fdcc-4800-afa1-3ab117c7ecc5"

#End Region

    ''' <summary>
    ''' Server names parsed from the CdxxrServerName line of RIF.dat. LoadRIF clears and refills the
    ''' list on every successful read, and the DisplayUI path passes it to fMain.GetCustSettings.
    ''' </summary>
    Private _dbServers As New List(Of String)

    ''' <summary>
    ''' Meant to be called by the COM client before Execute; any exception from the constructor is
    ''' swallowed, so Load itself never fails to the caller.
    ''' </summary>
    Public Sub Load()

        Try
            ' Only the constructor's side effects matter here; the instance goes out of scope at
            ' once.
            Dim eIO As New EagleInteropServices 'just invoking the constructor copy all the dll's 

        Catch ex As Exception
            'do nothing
        End Try

    End Sub

    ''' <summary>
    ''' Set only when RIF.dat is missing from the common application data folder but present in the
    ''' application folder. After that, LoadRIF never tries the copy again for this instance, even
    ''' if the copy failed.
    ''' </summary>
    Dim bTriedRifCopy As Boolean = False

    ''' <summary>
    ''' Filled from the CustCode line of RIF.dat. It isn't reset before each read, so it keeps its
    ''' earlier value when a newer file has no such line.
    ''' </summary>
    Dim CurrentCustCode As String = String.Empty
    ''' <summary>
    ''' Filled from the CurrentConfig line of RIF.dat; LoadRIF resets it to empty before each read.
    ''' </summary>
    Dim CurrentConfig As String = String.Empty

    ''' <summary>
    ''' Parses the request, records the msgNumber attribute in SEQ and the whole document in
    ''' xmlRequest, reloads RIF.dat, then branches on frmAction. Malformed XML makes LoadXml throw,
    ''' and the outer Catch turns that into the "Unhandled request" FPResponse with error code 10.
    ''' </summary>
    Public Function Execute(ByVal XmlRequestString As String) As String

        Try
            ' Stays None when no known tag is found, which leads to the final Else branch and the
            ' "Unrecognized Command" error response.
            Dim frmAction As FormActions = FormActions.None
            Dim xmlResponseString As String = String.Empty
            Dim xmlDoc As New XmlDocument

            dbg.Log("Incoming Request: ")
            dbg.Log(XmlRequestString)

            xmlDoc.LoadXml(XmlRequestString)

            Dim elem As XmlElement = Nothing

            'Test for various commands
            If xmlDoc.GetElementsByTagName("AllaNorUIIn").Count > 0 Then
                ' GetElementsByTagName searches the whole document, not just the root, so a tag
                ' nested anywhere selects the command. If a request holds several command tags,
                ' the first test in this chain wins.
                dbg.Log("Incoming request: Display UI")
                frmAction = FormActions.DisplayUI
                elem = xmlDoc.GetElementsByTagName("AllaNorUIIn").Item(0) 'DocumentElement
                ' The IsNumeric guard keeps CInt from throwing. With msgNumber="7", SEQ becomes 7;
                ' with an empty or non-numeric value, SEQ keeps whatever an earlier request set.
                If IsNumeric(elem.GetAttribute("msgNumber")) Then
                    SEQ = CInt(elem.GetAttribute("msgNumber"))
                End If
                ' The full request document is stored, not just the command element, for the fMain
                ' methods that run afterwards.
                xmlRequest = xmlDoc

            ElseIf xmlDoc.GetElementsByTagName("Init").Count > 0 Then
                dbg.Log("Incoming request: Initial UI")
                frmAction = FormActions.Init
                elem = xmlDoc.GetElementsByTagName("Init").Item(0)
                If IsNumeric(elem.GetAttribute("msgNumber")) Then SEQ = CInt(elem.GetAttribute("msgNumber"))
                xmlRequest = xmlDoc

            ElseIf xmlDoc.GetElementsByTagName("CalculateTakeoffLandingParameters").Count > 0 Then
                dbg.Log("Incoming request: Takeoff and Landing Calculation")
                frmAction = FormActions.TakeoffLandingCalculation
                elem = xmlDoc.GetElementsByTagName("CalculateTakeoffLandingParameters").Item(0)
                If IsNumeric(elem.GetAttribute("msgNumber")) Then SEQ = CInt(elem.GetAttribute("msgNumber"))
                xmlRequest = xmlDoc

            ElseIf xmlDoc.GetElementsByTagName("CalculateTakeoffParameters").Count > 0 Then
                dbg.Log("Incoming request: Takeoff Calculation")
                frmAction = FormActions.TakeoffCalculation
                elem = xmlDoc.GetElementsByTagName("CalculateTakeoffParameters").Item(0)
                If IsNumeric(elem.GetAttribute("msgNumber")) Then SEQ = CInt(elem.GetAttribute("msgNumber"))
                xmlRequest = xmlDoc

            ElseIf xmlDoc.GetElementsByTagName("CalculateLandingParameters").Count > 0 Then
                dbg.Log("Incoming request: Landing Calculation")
                frmAction = FormActions.LandingCalculation
                elem = xmlDoc.GetElementsByTagName("CalculateLandingParameters").Item(0)
                If IsNumeric(elem.GetAttribute("msgNumber")) Then SEQ = CInt(elem.GetAttribute("msgNumber"))
                xmlRequest = xmlDoc

            ElseIf xmlDoc.GetElementsByTagName("EnRouteParameters").Count > 0 Then
                dbg.Log("Incoming request: EnRouteParameters")
                frmAction = FormActions.EnrouteParameters
                elem = xmlDoc.GetElementsByTagName("EnRouteParameters").Item(0)
                If IsNumeric(elem.GetAttribute("msgNumber")) Then SEQ = CInt(elem.GetAttribute("msgNumber"))
                xmlRequest = xmlDoc

            ElseIf xmlDoc.GetElementsByTagName("CalculateEnrouteParameters").Count > 0 Then
                dbg.Log("Incoming request: Enroute Calculation")
                frmAction = FormActions.EnrouteCalculation
                elem = xmlDoc.GetElementsByTagName("CalculateEnrouteParameters").Item(0)
                If IsNumeric(elem.GetAttribute("msgNumber")) Then SEQ = CInt(elem.GetAttribute("msgNumber"))
                xmlRequest = xmlDoc

            ElseIf xmlDoc.GetElementsByTagName("ReleaseData").Count > 0 Then
                dbg.Log("Incoming request: Release Data")
                frmAction = FormActions.ReleaseData
                elem = xmlDoc.GetElementsByTagName("ReleaseData").Item(0)
                If IsNumeric(elem.GetAttribute("msgNumber")) Then SEQ = CInt(elem.GetAttribute("msgNumber"))
                xmlRequest = xmlDoc

            ElseIf xmlDoc.GetElementsByTagName("ReleaseSent").Count > 0 Then
                dbg.Log("Incoming request: Release Sent")
                frmAction = FormActions.ReleaseSent
                elem = xmlDoc.GetElementsByTagName("ReleaseSent").Item(0)
                If IsNumeric(elem.GetAttribute("msgNumber")) Then SEQ = CInt(elem.GetAttribute("msgNumber"))
                xmlRequest = xmlDoc

            ElseIf xmlDoc.GetElementsByTagName("RetrieveLoadsheetReport").Count > 0 Then
                dbg.Log("Incoming request: Retrieve Report")
                frmAction = FormActions.RetrieveReport
                elem = xmlDoc.GetElementsByTagName("RetrieveLoadsheetReport").Item(0)
                If IsNumeric(elem.GetAttribute("msgNumber")) Then SEQ = CInt(elem.GetAttribute("msgNumber"))
                xmlRequest = xmlDoc

            ElseIf xmlDoc.GetElementsByTagName("GetOewData").Count > 0 Then
                dbg.Log("Incoming request: Get OEW Data")
                frmAction = FormActions.GetOewData
                elem = xmlDoc.GetElementsByTagName("GetOewData").Item(0)
                If IsNumeric(elem.GetAttribute("msgNumber")) Then SEQ = CInt(elem.GetAttribute("msgNumber"))
                xmlRequest = xmlDoc

            ElseIf xmlDoc.GetElementsByTagName("GetActiveRunways").Count > 0 Then
                dbg.Log("Incoming request: GetActiveRunways")
                frmAction = FormActions.ActiveRunways
                elem = xmlDoc.GetElementsByTagName("GetActiveRunways").Item(0)
                If IsNumeric(elem.GetAttribute("msgNumber")) Then SEQ = CInt(elem.GetAttribute("msgNumber"))
                xmlRequest = xmlDoc

            Else
                ' xmlRequest is cleared so no earlier request document is left in place for an
                ' unknown command.
                dbg.Log("Unrecognized Command.  Shutting down.")
                frmAction = FormActions.None
                xmlRequest = Nothing

            End If

            ' Runs for every request, unrecognised ones included, so _dbServers and the RIF
            ' settings are current before any branch uses them; logContents False keeps the file
            ' details out of the log.
            LoadRIF(False)

            ' A UI request (AllaNorUIIn) without an AirlineCode element throws here and gets the error
            ' response. The settings row must be loaded before the buttons below are set.
            If frmAction = FormActions.DisplayUI Then
                'check settings for allowing functions
                'NOTE:  customer settings XML has to load first!
                Dim rowX As DataRow = fMain.GetCustSettings(xmlDoc.GetElementsByTagName("AirlineCode")(0).InnerText, _dbServers)

                ' Every function stays allowed when GetCustSettings returns no row; a row narrows
                ' them.
                Dim takeoff As Boolean = True
                Dim enroute As Boolean = True
                Dim landing As Boolean = True

                If rowX IsNot Nothing Then
                    ' Only an exact "Y" enables a function, so "y", "N" or an empty column
                    ' disables it.
                    takeoff = (rowX("OptT").ToString = "Y")
                    enroute = (rowX("OptR").ToString = "Y")
                    landing = (rowX("OptL").ToString = "Y")
                End If

                ' IsMainActive and TopMost are set before the dialog opens, so fMain comes up
                ' above other windows for this UI session.
                basMain.IsMainActive = True
                fMain.TopMost = True

                'Set up a form with which to call in case focus needs to be set on FP
                Dim FormFocusParent As New Form
                ' A hidden, minimised form that is kept off the taskbar. It is closed only after
                ' ShowDialog returns, so it exists for the whole dialog session.
                FormFocusParent.ShowInTaskbar = False
                FormFocusParent.Visible = False
                FormFocusParent.WindowState = FormWindowState.Minimized
                FormFocusParent.Show()

                Dim AcVersion As String = elem.GetAttribute("SpecVer")
                Dim elemApResults As String = "APResults"
                Dim elemApCode As String = "APCode"
                Dim elemEndResult As String = "APCodeEndResult"
                Dim elemTakeoffEnabled As String = "TakeoffLandingBlockStatus"
                Dim elemEnrouteEnabled As String = "EnrouteCalculationBlockStatus"

                ' From spec version 8 on the request uses the AllaNor element names. A version below 8 or
                ' a non-numeric one, such as "7" or empty, keeps the APResults names.
                If IsNumeric(AcVersion) AndAlso CInt(AcVersion) >= 8 Then
                    elemApResults = "LandingUI"
                    elemEndResult = "ApCodesUI"
                    elemApCode = "ApCodeUI"
                    elemTakeoffEnabled = "TakeoffUI"
                    elemEnrouteEnabled = "EnrouteUI"
                End If

                ' Origin and destination codes are shown in upper case, so "abcd" becomes "ABCD";
                ' a missing element clears the label rather than leaving the previous session's
                ' text.
                If xmlDoc.GetElementsByTagName("ApCodeOrigin").Count > 0 Then fMain.lblLimitApCodeOrigin.Text = xmlDoc.GetElementsByTagName("ApCodeOrigin")(0).InnerText.ToUpper Else fMain.lblLimitApCodeOrigin.Text = String.Empty
                If xmlDoc.GetElementsByTagName("ApCodeDest").Count > 0 Then fMain.lblLimitApCodeDest.Text = xmlDoc.GetElementsByTagName("ApCodeDest")(0).InnerText.ToUpper Else fMain.lblLimitApCodeDest.Text = String.Empty

                ' Resets the result fields left over from an earlier dialog. The wait images for
                ' the origin and destination runways appear only if takeoff or landing is allowed.
                fMain.txtLimitMrtw.Text = String.Empty
                fMain.txtLimitMrtw.Visible = False
                If takeoff Then fMain.imgWaitMrtw.Visible = True 'Show these until results come back
                fMain.txtLimitMrlw.Text = String.Empty
                fMain.txtLimitMrlw.Visible = False
                If landing Then fMain.imgWaitMrlw.Visible = True

                ' Every alternate and refile slot is cleared and hidden here. The loop below
                ' brings back only the slots named in the request.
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

                If xmlDoc.GetElementsByTagName(elemApResults).Count > 0 Then
                    'has alternates
                    Dim elemApRes As XmlElement = CType(xmlDoc.GetElementsByTagName(elemApResults)(0), XmlElement)
                    ' Without the end-result element, none of the alternate slots are filled, but
                    ' the landing button can still be enabled by the APResults check further down.
                    If elemApRes.GetElementsByTagName(elemEndResult).Count > 0 Then
                        Dim elemEnd As XmlElement = CType(elemApRes.GetElementsByTagName(elemEndResult)(0), XmlElement)
                        ' GetElementsByTagName matches descendants at any depth under the
                        ' end-result element, not only its direct children.
                        For Each elem2 As XmlElement In elemEnd.GetElementsByTagName(elemApCode)
                            ' The mode is lowercased, so "TakeAlt" matches "takealt". Unknown modes
                            ' (Dest among them) and blank values are ignored, and if a mode repeats,
                            ' the last one wins.
                            Dim eapType As String = elem2.GetAttribute("mode").ToLower
                            Dim eapValue As String = String.Empty
                            ' Only the first ApCode child is read. The value is trimmed before it
                            ' goes into the label, so " ABCD " shows as "ABCD".
                            If elem2.GetElementsByTagName("ApCode").Count > 0 Then eapValue = elem2.GetElementsByTagName("ApCode")(0).InnerText
                            'NOTE:  format is "nnnn" or has "(vvvv)" appended
                            If eapValue.Trim <> String.Empty Then
                                Select Case eapType
                                    Case "takealt"
                                        If xmlDoc.GetElementsByTagName(elemApResults).Count > 0 Then
                                            fMain.lblLimitApCodeToAlt.Text = eapValue.Trim
                                            If landing Then fMain.imgWaitMrlwToAlt.Visible = True
                                        End If
                                    Case "landalt1"
                                        If xmlDoc.GetElementsByTagName(elemApResults).Count > 0 Then
                                            fMain.lblLimitApCodeAlt1.Text = eapValue.Trim
                                            If landing Then fMain.imgWaitMrlwAlt1.Visible = True
                                        End If
                                    Case "landalt2"
                                        If xmlDoc.GetElementsByTagName(elemApResults).Count > 0 Then
                                            fMain.lblLimitApCodeAlt2.Text = eapValue.Trim
                                            If landing Then fMain.imgWaitMrlwAlt2.Visible = True
                                        End If
                                    Case "refiledest"
                                        If xmlDoc.GetElementsByTagName(elemApResults).Count > 0 Then
                                            fMain.lblLimitApCodeRefileDest.Text = eapValue.Trim
                                            If landing Then fMain.imgWaitMrlwRefileDest.Visible = True
                                        End If
                                    Case "refilealt1"
                                        If xmlDoc.GetElementsByTagName(elemApResults).Count > 0 Then
                                            fMain.lblLimitApCodeRefileAlt1.Text = eapValue.Trim
                                            If landing Then fMain.imgWaitMrlwRefileAlt1.Visible = True
                                        End If
                                    Case "refilealt2"
                                        If xmlDoc.GetElementsByTagName(elemApResults).Count > 0 Then
                                            fMain.lblLimitApCodeRefileAlt2.Text = eapValue.Trim
                                            If landing Then fMain.imgWaitMrlwRefileAlt2.Visible = True
                                        End If
                                End Select
                            End If
                        Next
                    End If
                End If

                'Disable functions based on customer XML
                If takeoff AndAlso xmlDoc.GetElementsByTagName(elemTakeoffEnabled).Count > 0 Then
                    ' Takeoff needs both the customer setting and the block-status element in the
                    ' request; either one missing disables the button.
                    fMain.btnTakeoff.Enabled = True
                Else
                    fMain.btnTakeoff.Enabled = False
                End If

                ' Landing depends on the results element, not a status element, so a request with
                ' no alternate data leaves landing disabled.
                If landing AndAlso xmlDoc.GetElementsByTagName(elemApResults).Count > 0 Then
                    fMain.btnLanding.Enabled = True
                Else
                    fMain.btnLanding.Enabled = False
                End If

                If enroute AndAlso xmlDoc.GetElementsByTagName(elemEnrouteEnabled).Count > 0 Then
                    fMain.btnEnroute.Enabled = True
                Else
                    fMain.btnEnroute.Enabled = False
                End If

                'Check defaults
                If Not takeoff AndAlso Not landing Then
                    ' Only when takeoff and landing are both disallowed and enroute is allowed
                    ' does the dialog drop its acceptance requirement.
                    If enroute Then fMain.AcceptanceRequirement = frmMain.AcceptanceRequirements.None
                End If

                ' ShowDialog blocks until the user closes fMain, so ResultsXML is read only after
                ' the dialog session has ended.
                fMain.ShowDialog()

                'Kill the focus parent form
                FormFocusParent.Close()
                ' The focus parent is closed only after the dialog returns, so it lasts for the
                ' whole session.
                FormFocusParent = Nothing


                'Wait for form to close. 

                'Make this function return the XML
                Return fMain.ResultsXML

            ElseIf frmAction = FormActions.Init Then
                ' Init and the other non-UI commands return the fMain method's result directly,
                ' with no dialog.
                Return fMain.InitIn()


            ElseIf frmAction = FormActions.TakeoffCalculation Then
                ' xmlResponseString starts empty, so the returned text is whatever TCalcIn leaves
                ' in it, or empty if it sets nothing.
                fMain.TCalcIn(Nothing, xmlResponseString)
                Return xmlResponseString

            ElseIf frmAction = FormActions.LandingCalculation Then
                ' Same pattern as the takeoff branch: the response comes back through
                ' xmlResponseString, not through a return value.
                fMain.LCalcIn(Nothing, xmlResponseString)
                Return xmlResponseString

            ElseIf frmAction = FormActions.TakeoffLandingCalculation Then
                Return fMain.CalcIn()

            ElseIf frmAction = FormActions.EnrouteParameters Then
                Return fMain.EParmsIn

            ElseIf frmAction = FormActions.EnrouteCalculation Then
                Return fMain.ECalcIn

            ElseIf frmAction = FormActions.ReleaseData Then
                Return fMain.ReleaseDataIn()

            ElseIf frmAction = FormActions.ReleaseSent Then
                Return fMain.ReleaseSentIn()

            ElseIf frmAction = FormActions.RetrieveReport Then
                Return fMain.RetrieveReportIn()

            ElseIf frmAction = FormActions.GetOewData Then
                ' CStr converts the result to the String that the COM method signature returns.
                Return CStr(fMain.GetOewDataIn())

            ElseIf frmAction = FormActions.ActiveRunways Then
                Return CStr(fMain.ARIn())

            Else
                ' Error code 10 and an empty requestID are used for both unknown commands and
                ' unhandled exceptions; only the message text differs.
                Return CreateErrorResponse(10, String.Empty, "Unrecognized Command.  Shutting down.")
            End If

        Catch ex As Exception
            ' Only the exception message is logged; the caller always gets an XML error string
            ' rather than an exception.
            dbg.Log(ex.Message)
            Return CreateErrorResponse(10, String.Empty, "Unhandled request-Shutting down.")

        End Try
    End Function

    ''' <summary>
    ''' Builds a one-element error document. For example, (10, "", "X") gives &lt;FPResponse
    ''' errorCode="10" requestID=""&gt;&lt;errorMsg&gt;X&lt;/errorMsg&gt;&lt;/FPResponse&gt;, and
    ''' any failure while building it yields an empty string instead.
    ''' </summary>
    Private Function CreateErrorResponse(ByVal errorCode As Integer, ByVal requestID As String, ByVal errorMsg As String) As String

        Try
            Dim msg As XmlDocument = New XmlDocument
            Dim attr As XmlAttribute
            Dim elem As XmlElement
            Dim fpr As XmlElement

            'Create FPResponse element
            fpr = msg.CreateElement("FPResponse")

            attr = msg.CreateAttribute("errorCode")
            ' CStr gives the invariant digits, for example 10 becomes "10".
            attr.InnerText = CStr(errorCode)
            fpr.Attributes.Append(attr)

            attr = msg.CreateAttribute("requestID")
            attr.InnerText = requestID
            fpr.Attributes.Append(attr)

            elem = msg.CreateElement("errorMsg")
            elem.InnerText = errorMsg
            fpr.AppendChild(elem)


            msg.AppendChild(fpr)

            Return msg.OuterXml

        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Makes sure RIF.dat is present in the common application data folder, then reads and decodes
    ''' it line by line. It fills _dbServers, CurrentConfig, CurrentCustCode,
    ''' basMain.CfpsRwySourceFormat and basMain.MelCdlSourceOption. Errors are logged and never
    ''' thrown to Execute.
    ''' </summary>
    Private Function LoadRIF(logContents As Boolean) As Boolean

        Try
            Try
                ' The copy is tried at most once per instance, and only when the target is missing
                ' and a copy exists in the application folder.
                If Not bTriedRifCopy Then
                    If Not File.Exists(My.Computer.FileSystem.CombinePath(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "RIF.dat")) Then
                        'if it doesn't exist where it should, check to see if it exists in the application folder.
                        If File.Exists(My.Computer.FileSystem.CombinePath(My.Application.Info.DirectoryPath, "RIF.dat")) Then
                            'copy to the place there it should be, and try again.
                            bTriedRifCopy = True
                            dbg.Log("Copying RIF.dat from:  " & My.Computer.FileSystem.CombinePath(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "RIF.dat") & " to " & My.Computer.FileSystem.CombinePath(My.Application.Info.DirectoryPath, "RIF.dat"))


                            ' Creating the AdProfiles subfolder creates its parent as well, so
                            ' File.Copy below has a destination folder.
                            If Not ((Directory.Exists(My.Computer.FileSystem.CombinePath(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Evsarix")))) Then
                                'should probably check for the directories, et al. but not gonna at this point.
                                Try
                                    ' Creating "Evsarix\AdProfiles" also creates "Evsarix". This
                                    ' block runs only when "Evsarix" is missing.
                                    Directory.CreateDirectory(My.Computer.FileSystem.CombinePath(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Evsarix\AdProfiles"))

                                    Try
                                        Directory.CreateDirectory(My.Computer.FileSystem.CombinePath(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Evsarix"))
                                    Catch ex As Exception
                                        dbg.Log("Error in making Evsarix directory:  " & My.Computer.FileSystem.CombinePath(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Evsarix"))
                                        dbg.Log(ex.Message)
                                    End Try
                                Catch ex As Exception
                                    dbg.Log("Error in making Evsarix directory:  " & My.Computer.FileSystem.CombinePath(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Evsarix\AdProfiles"))
                                    dbg.Log(ex.Message)
                                End Try
                            End If

                            Try
                                ' File.Copy is called without the overwrite flag, which is
                                ' acceptable because this point is reached only when the target
                                ' file does not exist.
                                File.Copy(My.Computer.FileSystem.CombinePath(My.Application.Info.DirectoryPath, "RIF.dat"), My.Computer.FileSystem.CombinePath(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "RIF.dat"))

                            Catch ex As Exception
                                dbg.Log("error copying.")
                                dbg.Log(ex.Message)
                            End Try
                        End If
                    End If
                End If
            Catch ex As Exception
                'do nothing
            End Try

            CurrentConfig = String.Empty
            Dim sHttpQuery As String = String.Empty
            ' ReadAllBytes throws if the file is still missing after the copy attempt. The outer
            ' Catch then logs the error and returns, leaving _dbServers and the other settings as
            ' the last successful read left them.
            Dim bytes() As Byte = My.Computer.FileSystem.ReadAllBytes(My.Computer.FileSystem.CombinePath(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "RIF.dat"))
            If Not bytes Is Nothing Then
                If bytes.Length > 0 Then
                    Dim sTmp As String = String.Empty
                    ' Each byte b becomes the character with code 255 - b. For example, byte 190
                    ' becomes Chr(65), "A", and byte 255 becomes Chr(0).
                    For i As Integer = 0 To bytes.Length - 1
                        sTmp &= Chr(255 - CInt(bytes(i)))
                    Next

                    'Debug a little
                    If logContents Then dbg.Log("CoCo, Public" & sTmp.Length)

                    'declaration must be removed.
                    sTmp = sTmp.Replace("<?xml version=""1.0"" encoding=""utf-8"" ?>", "")

                    'Adjust servers if possible.
                    Dim blocks() As String = sTmp.Split(vbCr)
                    ' String.Split always returns at least one element, so every successful read
                    ' clears the server list before refilling it.
                    If blocks.Length > 0 Then
                        _dbServers.Clear()

                        For Each block As String In blocks
                            ' For each line, only the first matching marker in this If chain is
                            ' used. A line that holds both CdxxrServerName= and CurrentConfig= is
                            ' read as a server line only.
                            Dim CdxxrIndex As Integer = block.IndexOf("CdxxrServerName=")
                            If CdxxrIndex <> -1 Then
                                ' The server text starts one character past the
                                ' "<ApplicationPref=" marker. If that marker is absent, IndexOf
                                ' gives -1 and the text becomes the whole line.
                                Dim sPart As String = block.Substring(block.IndexOf("<ApplicationPref=") + 1)
                                ' Servers are separated by semicolons. With Option Strict Off, the
                                ' one-character string converts to the Char that Split expects.
                                Dim certainServers() As String = sPart.Split(";")
                                For Each server As String In certainServers
                                    ' Each piece is cut just before "<Password=". A piece without
                                    ' that marker makes Substring throw, and the outer Catch
                                    ' returns with only the servers added before it.
                                    server = server.Substring(0, server.IndexOf("<Password="))
                                    _dbServers.Add(server)
                                Next

                                If logContents Then dbg.Log("here are your available servers:  " & _dbServers.Count & " Schedule:  ")
                            ElseIf block.IndexOf("CurrentConfig=") <> -1 Then
                                ' The value runs from just after the marker to the end of the
                                ' line, so "CurrentConfig=ABC" yields "ABC". Splitting on CR alone
                                ' leaves any LF at the start of the next line, so no LF ends up in
                                ' these values.
                                CurrentConfig = block.Substring(block.IndexOf("CurrentConfig=") + "CurrentConfig=".Length)
                            ElseIf block.IndexOf("CustCode=") <> -1 Then
                                CurrentCustCode = block.Substring(block.IndexOf("CustCode=") + "CustCode=".Length)
                            ElseIf block.IndexOf("CfpsRwySourceFormat=") <> -1 Then
                                ' The value is stored in basMain module state, where other code
                                ' can read it after the call.
                                basMain.CfpsRwySourceFormat = block.Substring(block.IndexOf("CfpsRwySourceFormat=") + "CfpsRwySourceFormat=".Length)
                            ElseIf block.IndexOf("MelCdlSourceOption=") <> -1 Then
                                basMain.MelCdlSourceOption = block.Substring(block.IndexOf("MelCdlSourceOption=") + "MelCdlSourceOption=".Length)
                            End If
                        Next
                    End If
                End If
            End If

            If logContents Then dbg.Log("end all.read and code and server loading of RIF.DAT")

            ' The success path and the error path both return False, and Execute discards the
            ' value.
            Return False

        Catch ex As Exception
            ' Any exception raised while reading or parsing ends up here, and everything assigned
            ' before the failure stays in place.
            dbg.Log(" there was an error reading the file.")
            dbg.Log(ex.Message)
            Return False
        End Try

    End Function

End Class
