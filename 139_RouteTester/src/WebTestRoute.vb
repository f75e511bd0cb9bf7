' A Windows Forms dialog that sends an ICAO flight plan text to a remote validation service and
' shows the result, colouring the response box green or red and listing any errors in a grid. Load
' checks that the caller set the NAV cycle and CurrentUser, then Initialize copies the shared
' TestFPL into the text box. StartTest locks the inputs, snapshots the text into the shared
' FPLText and runs the background worker, whose TestRoute calls the service off the UI thread and
' marshals grid work back with Invoke. RunWorkerCompleted then shows Response and may auto-close.
' Selecting certain errors enables menu items that pull point names from the error text and raise
' ShowViaNotViaForm.
Imports SelnoTix.Domain.ASInterfaces.EntityInterfaces
Imports SelnoTix.Domain.ASNAV
Imports SelnoTix.Foundation.ASWebServices
Imports Janus.Windows.GridEX
Imports SelnoTix.Legacy.MapItems
Imports SelnoTix.Legacy.NavItems
Imports PPSData
Imports SelnoTix.Foundation
Imports SelnoTix.Legacy
Imports SelnoTix.Foundation.ASWebServices.FlightPlanValidationAndRouteAssistanceServiceReference
Imports System.ComponentModel

Public Class WebTestRoute

    ''' <summary>
    ''' Shared, so it is set on the class before the form loads. Initialize copies it into
    ''' txtFPLText.
    ''' </summary>
    Public Shared TestFPL As String

    ''' <summary>
    ''' Must be given through SetNAVCycle before the form loads. ExistsNAV and IsAWY pass it to
    ''' NavigationDataHelper.Instance to check point and airway names.
    ''' </summary>
    Dim m_NAVCycle As INAVDataSet

    ''' <summary>
    ''' Required before showing the form: IsFormDataValid rejects a missing user. Its account name
    ''' is sent with every validation request.
    ''' </summary>
    Public CurrentUser As ASInterfaces.UserInterfaces.IUser

    ''' <summary>
    ''' Set True by StartTest and back to False by SetStatusReady, so it is True only while a test
    ''' is locked in.
    ''' </summary>
    Public TestInprogress As Boolean = False

    ''' <summary>
    ''' When True, Load starts the test at once and AfterTestCompleted closes the form afterwards.
    ''' </summary>
    Public AutoTest As Boolean = False

    ''' <summary>
    ''' Only read when AutoTest is True. It then keeps the form open unless validation succeeded.
    ''' </summary>
    Public KeepOpenIfValidationFails As Boolean = False


    Private NetworkstatusOnline As String = "Network status: Online"
    Private NetworkstatusNotOnline As String = "Network status: Not online"
    ''' <summary>
    ''' Shared snapshot of txtFPLText taken on the UI thread in StartTest. The worker reads this
    ''' instead of the control.
    ''' </summary>
    Public Shared FPLText As String = ""

    ''' <summary>
    ''' Grid data source. ClearErrors empties it, and HandleNMFailedResponse refills it and rebinds
    ''' it through CFMUTestErrorBindingSource.
    ''' </summary>
    Private CFMUErrors As New List(Of CFMUTestShared.CFMUTestError)()

    ''' <summary>
    ''' Shared result text, written by the worker path and shown by AfterTestCompleted. ClearStatus
    ''' resets it before each run.
    ''' </summary>
    Public Shared Response As String = ""
    ''' <summary>
    ''' Shared result flag, reset by ClearStatus. It decides the green or red colour and whether an
    ''' auto test closes the form.
    ''' </summary>
    Public Shared FPLValidationSucceeded As Boolean = False


    ''' <summary>
    ''' Shared event raised with Type "VIA" or "NOTVIA" and the extracted point names. Handlers
    ''' attach to the class, not to a form instance.
    ''' </summary>
    Public Shared Event ShowViaNotViaForm(ByVal Type As String, Points As List(Of String))

    Private Sub WebTestRoute_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        Try
            ' Character code 27 is Escape, so pressing Escape closes the dialog.
            If Asc(e.KeyChar) = 27 Then
                Me.Close()
                e.Handled = True
            End If
        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Sub

    Public Sub SetNAVCycle(NAVCycle As INAVDataSet)
        m_NAVCycle = NAVCycle
    End Sub

    Private Sub NewTestRoute_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Throwing here only reaches CatchError, so the rest of Load is skipped but the form
            ' still appears. Shown repeats the user check and closes the form.
            If m_NAVCycle Is Nothing Then
                Throw New Exception("The Test Route form must have a NavCycle set before opening it")
            End If
            Dim MessageToUser As String = String.Empty
            If Not IsFormDataValid(MessageToUser) Then
                Throw New Exception(MessageToUser)
            End If

            SetNetworkAvailable()
            ' Keeps the status label in step with connectivity. FormClosed removes this handler
            ' again.
            AddHandler My.Computer.Network.NetworkAvailabilityChanged, AddressOf NetworkConnectedChanged
            Initialize()

            If AutoTest Then
                StartTest()
            End If

        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Runs once the form is visible. A missing CurrentUser makes the form close with Cancel,
    ''' because the exception in Load only reported the problem.
    ''' </summary>
    Private Sub AMEXSYCHGMsg_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Dim MessageToUser As String = ""
        If Not IsFormDataValid(MessageToUser) Then
            DialogResult = System.Windows.Forms.DialogResult.Cancel
            Close()
        End If
    End Sub

    Private Sub WebTestRoute_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' My.Computer.Network's event outlives the form, so removing the handler stops it from
        ' calling back into a closed form.
        RemoveHandler My.Computer.Network.NetworkAvailabilityChanged, AddressOf NetworkConnectedChanged
    End Sub

    ''' <summary>
    ''' Only a missing CurrentUser fails the check. MessageToUser then carries the text that Load
    ''' throws.
    ''' </summary>
    Private Function IsFormDataValid(ByRef MessageToUser As String) As Boolean
        IsFormDataValid = True

        If CurrentUser Is Nothing Then
            MessageToUser = "Error opening form - CurrentUser is missing."
            Return False
        End If

        Return True
    End Function

    Public Sub Initialize()
        Try
            Me.txtFPLText.Text = TestFPL
            ' Load calls this method, so with no connection the user is told why and the form
            ' closes before any test starts.
            If Not Connectivity.Network.IsConnected Then
                MsgBox("You cannot test a FPL if your computer is not connected to the internet.", MsgBoxStyle.Critical, "No internet connection available")
                Me.Close()
            End If
        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try

    End Sub

    Private Sub NetworkConnectedChanged(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.Devices.NetworkAvailableEventArgs)
        Try
            SetNetworkAvailable()
        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Regular font when online, bold when offline. The empty Catch drops any failure here without
    ''' reporting it.
    ''' </summary>
    Private Sub SetNetworkAvailable()
        Try
            If Connectivity.Network.IsConnected Then
                StatusStripOnline.Text = NetworkstatusOnline
                StatusStripOnline.Image = My.Resources.connect.ToBitmap
                StatusStripOnline.Font = New Font(StatusStripOnline.Font, FontStyle.Regular)
            Else
                StatusStripOnline.Text = NetworkstatusNotOnline
                StatusStripOnline.Image = My.Resources.NoConnect.ToBitmap
                StatusStripOnline.Font = New Font(StatusStripOnline.Font, FontStyle.Bold)
            End If
        Catch
        End Try
    End Sub


    ''' <summary>
    ''' Undoes the input locking that StartTest applies. AfterTestCompleted calls it once the worker
    ''' has finished.
    ''' </summary>
    Private Sub SetStatusReady()
        Try
            txtFPLText.Enabled = True
            btnTest.Enabled = True
            ToolStripStatusLabel1.Text = "Ready"
            Cursor = Cursors.Default
            TestInprogress = False
        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Clears the previous run's shared result and the response colour, so a new test starts from
    ''' neutral.
    ''' </summary>
    Private Sub ClearStatus()
        Try
            Response = ""
            FPLValidationSucceeded = False
            txtResponse.Text = ""
            txtResponse.BackColor = SystemColors.Control
        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Runs on a worker thread. TestRoute catches its own exceptions, so RunWorkerCompleted always
    ''' follows and re-enables the form.
    ''' </summary>
    Private Sub TestRouteBackgroundWorker_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles TestRouteBackgroundWorker.DoWork
        Try
            TestRoute()
        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' On success only the shared flag and Response are set, and AfterTestCompleted displays them.
    ''' If the service returns Nothing, Response stays "" and the flag stays False, so the response
    ''' box stays empty and uncoloured.
    ''' </summary>
    Private Sub TestRoute()
        Try
            If FPLText <> "" Then
                ' Invoke is needed because ClearErrors touches the binding source and the grid,
                ' which belong to the UI thread.
                Me.Invoke(New MethodInvoker(AddressOf ClearErrors))
                'validate fpl
                Dim FPLValidationResult = WebServiceFactoryFacade.GetFlightPlanValidationService.ValidateViaFPLString(CurrentUser.CurrentAccount.Name, FPLText)
                If FPLValidationResult IsNot Nothing Then
                    If FPLValidationResult.IsValid Then
                        FPLValidationSucceeded = True
                        Response = "FPL validation succeeded"
                    Else
                        ' Invoke waits for HandleNMFailedResponse to finish. Response and the
                        ' error list are therefore complete before DoWork returns and
                        ' RunWorkerCompleted reads them.
                        Me.Invoke(New MethodInvoker(Sub() HandleNMFailedResponse(FPLValidationResult.IfpsErrors.ToList(), FPLValidationResult.InputValidationErrors.ToList)))
                    End If
                End If
            Else
                ' StartTest only starts the worker when the text contains "(FPL-", so this branch
                ' is reached only if FPLText is empty.
                Throw New Exception("An error occurred while trying to test the FPL")
            End If
        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' IFPS errors take priority. Input validation errors are listed only when the IFPS list is
    ''' Nothing or empty. Each kept error becomes one "Code: Description" line in Response and one
    ''' grid row.
    ''' </summary>
    Sub HandleNMFailedResponse(IFPSErrors As List(Of IFPSError), InputValidationErrors As List(Of InputValidationError))
        ClearErrors()
        If IFPSErrors IsNot Nothing AndAlso IFPSErrors.Any Then
            FPLValidationSucceeded = False
            Response = "FPL validation failed" + vbCrLf
            Response += "ERRORS:"
            For Each [Error] As IFPSError In IFPSErrors
                ''---- Analyse errors
                If CType([Error], ASNMError).Code.ToUpper = "(R)ROUTE152" Then
                    'FPL VALIDATION IS OK IN THIS SPECIFIC CASE
                    FPLValidationSucceeded = True
                    Response = CType([Error], ASNMError).Description
                    ClearErrors()
                    Exit For
                Else
                    ' Service stack and exception entries are left out of both the text and the
                    ' grid.
                    If CType([Error], ASNMError).Code.ToUpper <> "ASNMSERVICEERRORSTACK" AndAlso CType([Error], ASNMError).Code.ToUpper <> "ASNMSERVICEERROREXCEPTION" Then
                        Response = Response & vbCrLf & CType([Error], ASNMError).Code & ": " & CType([Error], ASNMError).Description
                        CFMUErrors.Add(New CFMUTestShared.CFMUTestError([Error]))
                    End If
                End If
            Next
        ElseIf InputValidationErrors IsNot Nothing AndAlso InputValidationErrors.Any Then
            FPLValidationSucceeded = False
            Response = "FPL validation failed" + vbCrLf
            Response += "ERRORS:"
            For Each InputValidationError As InputValidationError In InputValidationErrors
                Response = Response & vbCrLf & CType(InputValidationError, ASNMError).Code & ": " & CType(InputValidationError, ASNMError).Description
                CFMUErrors.Add(New CFMUTestShared.CFMUTestError(InputValidationError))
            Next
        End If
        ' Rebinding is needed because ClearErrors set the data source to Nothing.
        Me.CFMUTestErrorBindingSource.DataSource = CFMUErrors
        ' Colouring needs txtResponse to be non-empty. That box is filled later by
        ' AfterTestCompleted, which calls UpdateStatusText again.
        UpdateStatusText()
    End Sub

    Private Sub ClearErrors()
        Try
            CFMUErrors.Clear()
            CFMUTestErrorBindingSource.DataSource = Nothing
            GridEX1.Refetch()
        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Sub


    Private Sub TestRouteBackgroundWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles TestRouteBackgroundWorker.RunWorkerCompleted
        Try
            AfterTestCompleted()

        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the UI thread after the worker. With AutoTest on and KeepOpenIfValidationFails off,
    ''' the form always closes. With both on, it closes only when FPLValidationSucceeded is True.
    ''' </summary>
    Public Sub AfterTestCompleted()
        Try
            txtResponse.Text = Response
            UpdateStatusText()
            SetStatusReady()
            txtFPLText.Focus()
            If AutoTest Then
                Dim ClosingAllowed As Boolean = True
                If KeepOpenIfValidationFails Then
                    ClosingAllowed = FPLValidationSucceeded
                End If
                If ClosingAllowed Then
                    Me.Close()
                End If
            End If

        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Sub

    Private Sub UpdateStatusText()
        Try
            ' Both boxes must hold text, so an empty response keeps the Control colour that
            ' ClearStatus set.
            If txtFPLText.Text <> "" AndAlso txtResponse.Text <> "" Then
                If FPLValidationSucceeded Then
                    txtResponse.BackColor = Color.Green
                Else
                    txtResponse.BackColor = Color.Red
                End If
            End If
        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Sub

    Private Sub btnTest_Click(sender As Object, e As EventArgs) Handles btnTest.Click
        Try
            StartTest()
        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Sub

    Private Sub StartTest()
        Try
            ' Any text containing "(FPL-" is accepted, at any position. Disabling the button
            ' prevents a second RunWorkerAsync while the worker is busy, which BackgroundWorker
            ' would reject.
            If txtFPLText.Text.IndexOf("(FPL-") >= 0 Then
                TestInprogress = True
                txtFPLText.Enabled = False
                btnTest.Enabled = False
                FPLText = txtFPLText.Text
                ClearStatus()
                Cursor = Cursors.WaitCursor
                ToolStripStatusLabel1.Text = "Testing ATC FPL. Please wait..."

                ' The work continues in DoWork, and RunWorkerCompleted restores the UI.
                TestRouteBackgroundWorker.RunWorkerAsync()
            Else
                MsgBox("Invalid FPL format")
            End If
        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Every error row is painted red. The "valid" test is a substring match, so descriptions
    ''' containing "invalid" also get the drop-down.
    ''' </summary>
    Private Sub GridEX1_FormattingRow(sender As Object, e As RowLoadEventArgs) Handles GridEX1.FormattingRow
        Dim FS As New GridEXFormatStyle
        Try
            Dim [Error] As CFMUTestShared.CFMUTestError = CType(e.Row.DataRow, CFMUTestShared.CFMUTestError)
            FS.BackColor = Color.Red
            e.Row.RowStyle = FS
            If CType(e.Row.DataRow, CFMUTestShared.CFMUTestError).Description.ToLower.IndexOf("valid") >= 0 Then
                e.Row.Cells(1).Column.DropDown = GridEX1.DropDowns(0)
            End If

        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Sub

    Private Sub GridEX1_SelectionChanged(sender As Object, e As EventArgs) Handles GridEX1.SelectionChanged
        Try
            DisableAllContentMenus()
            Dim SelectedError As CFMUTestShared.CFMUTestError = GetSelectedCFMUError()
            ' Only IFPS errors qualify. PROF205 enables the VIA action and PROF204 the NOT VIA
            ' action, and all other codes leave both disabled.
            If SelectedError IsNot Nothing AndAlso SelectedError.Type = "IFPSError" Then
                Select Case SelectedError.Code.ToUpper
                    Case "PROF205"
                        AddPointsToVIAPointsToolStripMenuItem.Enabled = True
                    Case "PROF204"
                        AddPointToNOTVIAPointsToolStripMenuItem.Enabled = True
                End Select
            End If

        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Sub

    Private Function GetSelectedCFMUError() As CFMUTestShared.CFMUTestError
        Try
            Dim SelectedItem As CFMUTestShared.CFMUTestError
            ' Returns an error only when exactly one record row is selected and its data item is a
            ' CFMUTestError. In every other case it returns Nothing.
            If (Me.GridEX1.SelectedItems.Count = 1) AndAlso (Me.GridEX1.SelectedItems(0).GetRow.RowType = RowType.Record AndAlso Not Me.GridEX1.SelectedItems(0) Is Nothing AndAlso Not Me.GridEX1.SelectedItems(0).GetRow Is Nothing AndAlso TypeOf ((Me.GridEX1.SelectedItems(0).GetRow.DataRow)) Is CFMUTestShared.CFMUTestError) Then
                SelectedItem = CType((Me.GridEX1.SelectedItems(0).GetRow.DataRow), CFMUTestShared.CFMUTestError)
            End If
            Return SelectedItem
        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
            ' if an error occured, set the value to nothing
            Return Nothing
        End Try

    End Function

    Private Sub DisableAllContentMenus()
        Try
            AddPointsToVIAPointsToolStripMenuItem.Enabled = False
            AddPointToNOTVIAPointsToolStripMenuItem.Enabled = False
        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Sub

    Private Sub AddPointsToVIAPointsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AddPointsToVIAPointsToolStripMenuItem.Click
        Try
            AddPointsToVIAPoints()
        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Sub

    Private Sub AddPointToNOTVIAPointsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AddPointToNOTVIAPointsToolStripMenuItem.Click
        Try
            AddPointsToNOTVIAPoints()
        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Needs both "[" and "]" in the description. Points are joined for the prompt, e.g. ABC and
    ''' DEF give "ABC, DEF". Answering No stops without raising the event.
    ''' </summary>
    Private Sub AddPointsToVIAPoints()
        Try
            Dim SelectedIFPSError As CFMUTestShared.CFMUTestError = GetSelectedCFMUError()
            Dim PointsText As String = ""
            If SelectedIFPSError.Description.ToLower.IndexOf("[") >= 0 AndAlso SelectedIFPSError.Description.ToLower.IndexOf("]") >= 0 Then
                Dim Points As List(Of String) = GetViaNOTViaPointsFromCFMUErrorDescription(SelectedIFPSError.Description)
                If Points.Count > 0 Then
                    For Each Item As String In Points
                        If PointsText = "" Then
                            PointsText = Item
                        Else
                            PointsText = PointsText + ", " + Item
                        End If
                    Next

                    If MsgBox("Do you want to add the points " + PointsText + " to the VIA points list?", MsgBoxStyle.Question + MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                        Exit Sub
                    End If
                    RaiseEvent ShowViaNotViaForm("VIA", Points)
                End If
            End If

        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as AddPointsToVIAPoints, but the event is raised with "NOTVIA".
    ''' </summary>
    Private Sub AddPointsToNOTVIAPoints()
        Try
            Dim SelectedIFPSError As CFMUTestShared.CFMUTestError = GetSelectedCFMUError()
            Dim PointsText As String = ""
            If SelectedIFPSError.Description.ToLower.IndexOf("[") >= 0 AndAlso SelectedIFPSError.Description.ToLower.IndexOf("]") >= 0 Then
                Dim Points As List(Of String) = GetViaNOTViaPointsFromCFMUErrorDescription(SelectedIFPSError.Description)
                If Points.Count > 0 Then
                    For Each Item As String In Points
                        If PointsText = "" Then
                            PointsText = Item
                        Else
                            PointsText = PointsText + ", " + Item
                        End If
                    Next

                    If MsgBox("Do you want to add the points " + PointsText + " to the NOT VIA points list?", MsgBoxStyle.Question + MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                        Exit Sub

                    End If
                    RaiseEvent ShowViaNotViaForm("NOTVIA", Points)
                End If
            End If

        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Takes the text after the last "] ", keeps at most its first three space-separated tokens of
    ''' up to five characters, then drops "DCT", airways and names unknown to the NAV cycle. For
    ''' "... [X] ABCDE UN123 FGHIJ KLM", the cut gives "ABCDE UN123 FGHIJ", and UN123 is dropped if
    ''' it is an airway.
    ''' </summary>
    Private Function GetViaNOTViaPointsFromCFMUErrorDescription(ByVal CFMUErrorDescription As String) As List(Of String)
        Try
            Dim ViaPoints As New List(Of String)
            Dim AWYs As New List(Of String)
            Dim NotValid As New List(Of String)
            Dim StartChar As Integer
            If CFMUErrorDescription.ToLower.IndexOf("[") >= 0 And CFMUErrorDescription.ToLower.IndexOf("]") >= 0 Then
                Dim LastBracket As Integer = CFMUErrorDescription.LastIndexOf("] ")

                ' A "] " at index 0 or not found (-1) yields an empty list.
                If LastBracket > 0 AndAlso LastBracket < CFMUErrorDescription.Length Then
                    Dim CFMUPointsSubset As String = CFMUErrorDescription.Substring(LastBracket + 2)
                    ' StartChar starts at 0, so the search begins at index 1. After three hits
                    ' StartChar marks the third space, and the text is cut there. Fewer spaces
                    ' leave StartChar at -1 and the text uncut.
                    For i As Integer = 1 To 3
                        StartChar = CFMUPointsSubset.IndexOf(" ", StartChar + 1)
                        If StartChar < 0 Then Exit For
                    Next
                    If StartChar > 0 AndAlso CFMUPointsSubset.Length > StartChar Then
                        CFMUPointsSubset = CFMUPointsSubset.Substring(0, StartChar)
                    End If

                    'only show three points, no more!
                    If CFMUPointsSubset.IndexOf(" ") > 0 Then
                        If CFMUPointsSubset.Substring(0, CFMUPointsSubset.IndexOf(" ")).Length <= 5 Then
                            ViaPoints.Add(CFMUPointsSubset.Substring(0, CFMUPointsSubset.IndexOf(" ")))
                        End If

                        CFMUPointsSubset = CFMUPointsSubset.Substring(CFMUPointsSubset.IndexOf(" ") + 1)
                        If CFMUPointsSubset.IndexOf(" ") > 0 Then

                            If CFMUPointsSubset.Substring(0, CFMUPointsSubset.IndexOf(" ")).Length <= 5 Then
                                ViaPoints.Add(CFMUPointsSubset.Substring(0, CFMUPointsSubset.IndexOf(" ")))
                            End If
                            CFMUPointsSubset = CFMUPointsSubset.Substring(CFMUPointsSubset.IndexOf(" ") + 1)
                        End If

                        ' The last remaining token is kept only if it has five characters or
                        ' fewer.
                        If CFMUPointsSubset.Length <= 5 Then
                            ViaPoints.Add(CFMUPointsSubset)
                        End If

                        'remove Airways and DCTs and not existing points
                        For Each Item As String In ViaPoints
                            If Item.ToUpper = "DCT" Then
                                AWYs.Add(Item)
                            Else
                                If IsAWY(Item) Then
                                    AWYs.Add(Item)
                                End If
                            End If
                        Next

                        ' Removal happens after the loop, because removing from ViaPoints while
                        ' iterating it would break the For Each.
                        For Each Item As String In AWYs
                            ViaPoints.Remove(Item)
                        Next

                        'Get the points in ViaPoints, that do not exist in NAVDataset.
                        For Each Item As String In ViaPoints
                            ' Known-ness is checked against the form's NAV cycle. Names it does
                            ' not hold are removed in the next loop.
                            If Not ExistsNAV(Item) Then
                                NotValid.Add(Item)
                            End If
                        Next

                        'Remove the points that do not exist
                        For Each Item As String In NotValid
                            ViaPoints.Remove(Item)
                        Next
                    End If
                End If
            End If
            Return ViaPoints
        Catch ex As Exception
            ErrorHandler.ErrorHandler.CatchError(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Delegates to the NavigationDataHelper instance for this form's NAV cycle, which must have
    ''' been set.
    ''' </summary>
    Private Function ExistsNAV(ByVal pointId As String) As Boolean
        Return NavigationDataHelper.Instance(Me.m_NAVCycle).IsNAV(pointId)
    End Function

    Private Function IsAWY(ByVal airwayId As String) As Boolean
        Return NavigationDataHelper.Instance(Me.m_NAVCycle).IsAirway(airwayId)
    End Function

End Class
