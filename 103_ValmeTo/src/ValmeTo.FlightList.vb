' Shows the flight plans of every account checked in the Accounts menu, loaded from the AMEXSY web
' service, and keeps a separate list of flights that were not filed. ValidUsers builds the account
' menu. Each menu item carries its user in Tag, and UpdateFPLList and UpdateFlightsNotFiled query
' only the checked items. On load the control picks a current user, restores a saved grid layout,
' caches service lookup lists, fixes the sort order, sets the initial period and runs a first
' refresh. A refresh saves the selected and expanded flights by Id, rebuilds the grid's data
' source, then restores both by Id, because row positions change.
Imports SelnoTix.Foundation.ASWebServices
Imports SelnoTix.Foundation.ASWebServices.Interfaces
Imports SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference
Imports ASManagerFactory.ShellInterfaces
Imports SelnoTix.Legacy.Connectivity

Partial Public Class ValmeTo
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' The setter rebuilds the Accounts menu from the list, so the menu check marks, not this list,
    ''' decide which accounts a refresh queries.
    ''' </summary>
    Public Property ValidUsers() As List(Of ASInterfaces.UserInterfaces.IUser)
        Get
            Return m_ValidUsers
        End Get
        Set(ByVal value As List(Of ASInterfaces.UserInterfaces.IUser))

            m_ValidUsers = value

            ' Clearing first means each assignment replaces the menu entries instead of adding to
            ' them.
            AccountsToolStripMenuItem.DropDownItems.Clear()
            If Not value Is Nothing Then
                For Each user As ASInterfaces.UserInterfaces.IUser In value
                    Dim tsmiAccount As New ToolStripMenuItem
                    tsmiAccount.Text = user.CurrentAccount.ICAO_ID & " " & user.UserName.UserName
                    tsmiAccount.Tag = user
                    ' CheckOnClick lets the user add or drop an account from later refreshes just
                    ' by clicking its menu entry.
                    tsmiAccount.CheckOnClick = True
                    ' When CurrentUser is set, only the account whose user name
                    ' matches it starts checked.
                    tsmiAccount.Checked = Not CurrentUser Is Nothing AndAlso user.UserName.UserName = CurrentUser.UserName.UserName
                    ' AccountClicked runs on every click, after CheckOnClick has already toggled
                    ' the check mark.
                    AddHandler tsmiAccount.Click, AddressOf AccountClicked
                    AccountsToolStripMenuItem.DropDownItems.Add(tsmiAccount)
                Next
            End If
            ' The menu is shown even when value is Nothing, in which case it stays empty.
            AccountsToolStripMenuItem.Visible = True
        End Set
    End Property

    ''' <summary>
    ''' F5 runs the same path as the Refresh button, passing Nothing for both arguments, and marks
    ''' the key as handled.
    ''' </summary>
    Private Sub ValmeTo_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Try
            If e.KeyCode = System.Windows.Forms.Keys.F5 Then
                btnRefresh_Click(Nothing, Nothing)
                e.Handled = True
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

    End Sub

    Private Sub FPLViewer_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            ' The first valid user is preferred. Only when the list is empty is the user read from
            ' PPS2CBSettings.
            If CurrentUser Is Nothing Then
                If m_ValidUsers.Count > 0 Then
                    CurrentUser = ValidUsers.Item(0)
                Else
                    CurrentUser = SelnoTix.Legacy.PPS2CBSettings.GetCurrentUser
                End If
            End If

            'check if LongAck is Enabled for this user (lookup user settings)
            If Not IsLongAckEnabled() Then
                LabelLongAck.Visible = False
                PboxMagenta.Visible = False
            End If

            ' The layout file is kept in the per-user application data folder, so each Windows
            ' user has their own grid layout.
            AMEXSYFPLGridLayoutFile = System.IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.CurrentUserApplicationData, "AMEXSYFPLGridLayoutFile.glf")
            If IO.File.Exists(AMEXSYFPLGridLayoutFile) Then
                ' Any failure while reading the layout file is swallowed, and the grid keeps
                ' whatever layout it had.
                Try
                    Dim o As Janus.Windows.GridEX.GridEXLayout
                    ' The designer layout is captured before the saved file is loaded, so it can
                    ' be put back if the saved layout lacks required columns.
                    o = FPLGrid.DesignTimeLayout
                    Using stream As New System.IO.FileStream(AMEXSYFPLGridLayoutFile, IO.FileMode.Open)
                        FPLGrid.LoadLayoutFile(stream)
                    End Using
                    ' All three columns must exist. If any one is missing, the whole saved layout
                    ' is discarded in favour of the designer layout.
                    If Not (CheckColumnExists("RouteKey") And CheckColumnExists("CBRouteKey") And CheckColumnExists("AircraftRegNumber")) Then
                        ResetFPLGridLayout(o)
                    End If
                Catch
                End Try
            End If

            'read some static values into a local variable to avoid reading the values EVERY time
            Using service As IAMEXSYService = WebServiceFactoryFacade.GetAMEXSYService
                ' These lists are read once per load. ContainsTestAddress uses TestAddressList
                ' later without calling the service again.
                TestAddressList = service.GetTestAddressList
                ATCUnitAddressList = service.GetATCUnitAddressList
            End Using


            'this sort setting should not be overriden by the designed layout
            FPLGrid.Tables(0).SortKeys.Clear()
            ' Sort keys are reapplied after loading the layout. Rows are ordered by ATCDOF first,
            ' and rows with the same ATCDOF are ordered by ATCTime.
            FPLGrid.Tables(0).SortKeys.Add(New Janus.Windows.GridEX.GridEXSortKey(FPLGrid.Tables(0).Columns("ATCDOF"), Janus.Windows.GridEX.SortOrder.Ascending))
            FPLGrid.Tables(0).SortKeys.Add(New Janus.Windows.GridEX.GridEXSortKey(FPLGrid.Tables(0).Columns("ATCTime"), Janus.Windows.GridEX.SortOrder.Ascending))

            ' Legend images for the flight state colours. The magenta legend box shows the Blue
            ' resource.
            PboxMagenta.Image = My.Resources.Blue.ToBitmap
            PboxGreen.Image = My.Resources.Green.ToBitmap
            PboxYellow.Image = My.Resources.Yellow.ToBitmap
            PboxRed.Image = My.Resources.Red.ToBitmap
            PboxPurple.Image = My.Resources.Purple.ToBitmap
            PboxOrange.Image = My.Resources.Orange.ToBitmap
            MsgToolTip.IsBalloon = True

            ' Period must be set before the first refresh, because ReadAccountSpecificData turns
            ' Period into the service interval.
            SetInitialPeriod()
            btnRefresh_Click(Nothing, Nothing)

            Me.FPLGrid.Focus()
            ' The flight grid takes the message grid's font so both grids look the same.
            Me.FPLGrid.Font = Me.MessageGrid.Font

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Restores the layout the grid was designed with, ignoring any error.
    ''' </summary>
    Private Sub ResetFPLGridLayout()
        'the factory GridEXLayout
        Try
            ResetFPLGridLayout(FPLGrid.DesignTimeLayout)
        Catch
            'ignore
        End Try
    End Sub

    ''' <summary>
    ''' If loading the given layout fails, the error is ignored and the grid keeps its current
    ''' layout.
    ''' </summary>
    Private Sub ResetFPLGridLayout(ByVal Layout As Janus.Windows.GridEX.GridEXLayout)
        Try
            FPLGrid.LoadLayout(Layout)
        Catch
            'ignore
        End Try
    End Sub

    Private Sub SetInitialPeriod()
        Try
            ' The bold font marks which period link is active.
            LnkPrev2Next6Hrs.Font = New Font(LnkPrev2Next6Hrs.Font, FontStyle.Bold)
            Period = FPLListPeriod.Prev2Next6Hrs

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the flight grid from every checked account. It runs only when the network is
    ''' connected, AllowUpdate is set and no update is already running. UpdateInProgress is the
    ''' guard, and the Finally block resets it together with the cursor and status text.
    ''' </summary>
    Private Sub UpdateFPLList()

        Dim items As List(Of FPLListItem) 'used to overwrite the grid datasource
        Dim FlightsExpanded As New List(Of Integer)   'used to restore the former expanded state to the flights

        Try
            If Network.IsConnected Then
                m_Log.Debug("Start updating FPL List")
                If AllowUpdate AndAlso Not UpdateInProgress Then
                    UpdateInProgress = True
                    RaiseEvent AMEXSYAction("Updating FPL List...")
                    Me.Cursor = Cursors.WaitCursor

                    items = CType(FPLGrid.DataSource, List(Of FPLListItem))

                    ' Selection and expansion are saved as flight Ids, not row positions, because
                    ' the row set is replaced below.
                    SelFPLList = GetFPLListSelectedIndexes()    'which flights are selected should be saved before updating the table
                    FlightsExpanded = GetFPLListExpandedIndexes()   'which flights are expanded should be saved before updating the table
                    items = New List(Of FPLListItem)

                    Dim userItem As ToolStripMenuItem
                    ' Every checked account appends to the same list, so the grid shows the
                    ' combined flights of all checked accounts.
                    For Each userItem In AccountsToolStripMenuItem.DropDownItems
                        If userItem.Checked Then
                            ReadAccountSpecificData(CType(userItem.Tag, ASInterfaces.UserInterfaces.IUser), items)
                        End If
                    Next

                    FPLGrid.DataSource = items
                    ' With no rows left, no flight can be selected, so the message pane and its
                    ' label are cleared.
                    If FPLGrid.RowCount = 0 Then
                        MessageGrid.DataSource = Nothing
                        Me.lblMessages.Text = ""
                    End If

                    ' Expansion is restored before selection.
                    SetFPLListExpandedItems(FlightsExpanded)     'restore the flights expanded before refreshing the table
                    SetFPLListSelectedItems(SelFPLList)  'set the selected flights after updating the table

                End If
            End If

            'update the last refresh
            Timer1.Stop()
            Timer1.Start()
            RaiseEvent AMEXSYRefreshAction("Last updated: " & DateTime.Now.ToString)

        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            UpdateInProgress = False
            Me.Cursor = Cursors.Default
            RaiseEvent AMEXSYAction("Ready")
            m_Log.Debug("FPL List updated")
        End Try


    End Sub

    ''' <summary>
    ''' Adds one account's flights to items. Accounts with an empty user name or password are
    ''' skipped without a service call. Period is mapped to the interval text the service expects;
    ''' for example, Prev2Next6Hrs becomes "-2H+6H".
    ''' </summary>
    Private Sub ReadAccountSpecificData(ByVal user As ASInterfaces.UserInterfaces.IUser, ByVal items As List(Of FPLListItem))
        Dim interval As String = ""

        If String.IsNullOrEmpty(user.UserName.UserName) Then
            Exit Sub
        End If
        If String.IsNullOrEmpty(user.Password) Then
            Exit Sub
        End If

        Select Case Period
            Case FPLListPeriod.Prev2Next6Hrs
                interval = "-2H+6H"
            Case FPLListPeriod.Today
                interval = "TODAY"
            Case FPLListPeriod.Tomorrow
                interval = "TOMORROW"
            Case FPLListPeriod.Next24Hrs
                interval = "+0H+24H"
            Case FPLListPeriod.Recent
                interval = "-24H+0H"
            Case FPLListPeriod.All
                interval = ""
        End Select

        Dim currentUserFPLIDs As List(Of FPLListItem)
        Dim fullList As List(Of FPLListItem)
        Using service As IAMEXSYService = WebServiceFactoryFacade.GetAMEXSYService()

            currentUserFPLIDs = service.GetPPSUserFPLListWithInterval(user, interval).ToList

            ' Each row is stamped with the account name, so rows from different accounts can be
            ' told apart in the combined list.
            For Each fplID As FPLListItem In currentUserFPLIDs
                fplID.PPSName = user.CurrentAccount.Name
            Next

            fullList = New List(Of FPLListItem)(currentUserFPLIDs)

            ' This field is overwritten for each account, so the tab filter below uses the current
            ' account's validation-mode list.
            FPLValidationModeList = service.GetPPSUserFPLValidationModeList(user)

            ' This makes one GetMsgsForFlight call per flight. A flight whose messages include an
            ' ACK that IsLongAck accepts is recorded in FlightsWithLongAck, keyed by its Id.
            If IsLongAckEnabled() Then
                For Each fplID As FPLListItem In fullList
                    Dim messages As List(Of FPLMessage) = service.GetMsgsForFlight(user, fplID.Id).ToList
                    For Each msg As FPLMessage In messages
                        If msg.Type = "ACK" Then
                            If IsLongAck(msg) Then
                                ' The ContainsKey check stops Add from throwing when the same
                                ' flight is seen again on a later refresh, because the dictionary
                                ' is not cleared here.
                                If Not FlightsWithLongAck.ContainsKey(fplID.Id) Then
                                    FlightsWithLongAck.Add(fplID.Id, fplID.Id)
                                    Exit For 'exit the loop because the key was found
                                End If
                            End If
                        End If
                    Next
                Next
            End If
        End Using

        ' The Live tab shows flights that are not in validation mode, and any other tab shows only
        ' those that are, so each flight appears in exactly one view.
        If TabControl1.SelectedTab.Name = Me.tabLive.Name Then
            'used to overwrite the grid datasource
            For Each fplID As FPLListItem In fullList
                If Not FPLValidationModeList.Contains(fplID.Id) Then
                    items.Add(fplID)
                End If
            Next
        Else
            For Each fplID As FPLListItem In fullList
                If FPLValidationModeList.Contains(fplID.Id) Then
                    items.Add(fplID)
                End If
            Next
        End If


        ' BlinkItems is cleared after each account is read.
        BlinkItems.Clear()

    End Sub

#Region "Flights not Send"
    ''' <summary>
    ''' Rebuilds the not-filed list from scratch for the checked accounts, then updates the warning
    ''' link.
    ''' </summary>
    Public Sub UpdateFlightsNotFiled()
        Try
            CBFlightsNotFiled = New List(Of CBFlightLog)

            'for each currency obtain the flights not Send
            Dim tsmiAccount As ToolStripMenuItem
            For Each tsmiAccount In AccountsToolStripMenuItem.DropDownItems
                If tsmiAccount.Checked Then
                    Dim user As ASInterfaces.UserInterfaces.IUser = CType(tsmiAccount.Tag, ASInterfaces.UserInterfaces.IUser)
                    AddFlightsNotFiled(user)
                End If
            Next

            SetFlightsNotFiledState()

        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

    End Sub

    Private Sub SetFlightsNotFiledState()

        ' When at least one flight was not filed, the error icon is set next to the link, using
        ' the link's own text as the message.
        If CBFlightsNotFiled.Count > 0 Then
            ErrorProvider1.SetError(Me.lnkFlightsNotFiled, lnkFlightsNotFiled.Text)
            lnkFlightsNotFiled.Visible = True
        Else
            ErrorProvider1.Clear()
            lnkFlightsNotFiled.Visible = False
        End If


    End Sub

    ''' <summary>
    ''' Appends this account's not-filed flight logs to the shared list. It does not clear the list;
    ''' UpdateFlightsNotFiled does that.
    ''' </summary>
    Private Sub AddFlightsNotFiled(ByVal user As ASInterfaces.UserInterfaces.IUser)

        Using service As IAMEXSYService = WebServiceFactoryFacade.GetAMEXSYService
            Dim refusedFlightsForCurrentPerson() As CBFlightLog = service.GetCBFlightLogsNotFiled(user)
            CBFlightsNotFiled.AddRange(refusedFlightsForCurrentPerson)
        End Using

    End Sub

    ''' <summary>
    ''' Removes every log whose PPSName matches the account name. The index advances only when
    ''' nothing is removed, because RemoveAt shifts later items down. For example, in [A, A, B] with
    ''' A removed, index 0 is removed twice, then B at index 0 is kept and the loop ends.
    ''' </summary>
    Private Sub RemoveFlightsNotFiled(ByVal user As ASInterfaces.UserInterfaces.IUser)
        Dim index As Integer = 0
        While index < CBFlightsNotFiled.Count
            If CBFlightsNotFiled.Item(index).PPSName = user.CurrentAccount.Name Then
                CBFlightsNotFiled.RemoveAt(index)
            Else
                index += 1
            End If
        End While

    End Sub

    ''' <summary>
    ''' Returns True when any cached test address appears anywhere inside ATCAddr, since it matches
    ''' substrings and not whole addresses. Returns False when the list is Nothing.
    ''' </summary>
    Private Function ContainsTestAddress(ByVal ATCAddr As String) As Boolean
        Try
            If Not TestAddressList Is Nothing Then
                For Each addr As String In TestAddressList
                    If ATCAddr.IndexOf(addr) >= 0 Then
                        Return True
                    End If
                Next
            End If
            Return False
        Catch ex As Exception
            MsgBox(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Collects the Ids of the selected flights into the shared SelFPLList and returns that same
    ''' list. When a selected row is a child row, the Id of its parent flight is used, so one flight
    ''' can be added more than once. Returns Nothing after an error.
    ''' </summary>
    Private Function GetFPLListSelectedIndexes() As List(Of Integer)

        Dim selection As Janus.Windows.GridEX.GridEXSelectedItem
        Dim fpl As AMEXSYServiceReference.FPLListItem

        Try
            SelFPLList.Clear()
            For Each selection In FPLGrid.SelectedItems
                If Not selection.GetRow Is Nothing Then
                    If TypeOf selection.GetRow.DataRow Is AMEXSYServiceReference.FPLListItem Then
                        fpl = CType(selection.GetRow.DataRow, AMEXSYServiceReference.FPLListItem)
                        If Not fpl Is Nothing Then
                            SelFPLList.Add(fpl.Id)
                        End If
                    Else
                        If Not selection.GetRow.Parent Is Nothing Then
                            If TypeOf selection.GetRow.Parent.DataRow Is AMEXSYServiceReference.FPLListItem Then
                                fpl = CType(selection.GetRow.Parent.DataRow, AMEXSYServiceReference.FPLListItem)
                                If Not fpl Is Nothing Then
                                    SelFPLList.Add(fpl.Id)
                                End If
                            End If
                        End If
                    End If
                End If
            Next
            Return SelFPLList
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Same walk as GetFPLListSelectedIndexes, but it collects the FPLListItem objects themselves
    ''' into SelFPLListItems.
    ''' </summary>
    Private Function GetFPLListSelectedItems() As List(Of AMEXSYServiceReference.FPLListItem)

        Dim selection As Janus.Windows.GridEX.GridEXSelectedItem

        Try
            SelFPLListItems.Clear()
            For Each selection In FPLGrid.SelectedItems
                If TypeOf selection.GetRow.DataRow Is AMEXSYServiceReference.FPLListItem Then
                    Dim fplItem As AMEXSYServiceReference.FPLListItem = CType(selection.GetRow.DataRow, AMEXSYServiceReference.FPLListItem)
                    SelFPLListItems.Add(fplItem)
                Else
                    If Not selection.GetRow.Parent Is Nothing AndAlso TypeOf selection.GetRow.Parent.DataRow Is AMEXSYServiceReference.FPLListItem Then
                        Dim fplItem As AMEXSYServiceReference.FPLListItem = CType(selection.GetRow.Parent.DataRow, AMEXSYServiceReference.FPLListItem)
                        SelFPLListItems.Add(fplItem)
                    End If
                End If
            Next
            Return SelFPLListItems
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the Ids of the expanded flight rows. For a group header it checks the header's
    ''' direct children instead of the header itself, so only one level of grouping is inspected.
    ''' </summary>
    Private Function GetFPLListExpandedIndexes() As List(Of Integer)

        Dim FPLListExpanded As New List(Of Integer)
        Dim childRows() As Janus.Windows.GridEX.GridEXRow

        Try
            If FPLGrid.RowCount > 0 Then
                Dim rows() As Janus.Windows.GridEX.GridEXRow = FPLGrid.GetRows
                For Each row As Janus.Windows.GridEX.GridEXRow In rows
                    If row.RowType = Janus.Windows.GridEX.RowType.GroupHeader Then
                        childRows = row.GetChildRows
                        For Each child As Janus.Windows.GridEX.GridEXRow In childRows
                            If child.Expanded Then
                                FPLListExpanded.Add(CInt(child.Cells("Id").Value))
                            End If
                        Next
                    Else
                        If row.Expanded Then
                            FPLListExpanded.Add(CInt(row.Cells("Id").Value))
                        End If
                    End If
                Next
            End If
            Return FPLListExpanded
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Restores the selection by Id. With an empty list, the first row is selected and made
    ''' current. Otherwise every row whose Id is in the list is selected, and the first match
    ''' becomes the current row. The parameter hides the field of the same name.
    ''' </summary>
    Private Sub SetFPLListSelectedItems(ByVal SelFPLList As List(Of Integer))
        Dim row As Janus.Windows.GridEX.GridEXRow
        Dim rows() As Janus.Windows.GridEX.GridEXRow
        Dim childRows() As Janus.Windows.GridEX.GridEXRow
        Dim newSelected As Integer = -1

        Try
            FPLGrid.SelectedItems.Clear()
            If FPLGrid.RowCount > 0 Then
                rows = FPLGrid.GetRows
                For Each row In rows
                    If row.RowType = Janus.Windows.GridEX.RowType.GroupHeader Then
                        ' childRows is assigned only for group headers, and it is read only in the
                        ' branch for group headers below.
                        childRows = row.GetChildRows
                    End If
                    If SelFPLList.Count = 0 Then
                        FPLGrid.SelectedItems.Add(row.Position)
                        FPLGrid.Row = row.Position
                        Exit For
                    Else
                        If row.RowType = Janus.Windows.GridEX.RowType.GroupHeader Then
                            For Each child As Janus.Windows.GridEX.GridEXRow In childRows
                                If SelFPLList.Contains(CInt(child.Cells("Id").Value)) Then
                                    FPLGrid.SelectedItems.Add(child.Position)
                                    If newSelected = -1 Then
                                        newSelected = child.Position
                                    End If
                                End If
                            Next
                        Else
                            If SelFPLList.Contains(CInt(row.Cells("Id").Value)) Then
                                FPLGrid.SelectedItems.Add(row.Position)
                                If newSelected = -1 Then
                                    newSelected = row.Position
                                End If
                            End If
                        End If
                    End If
                    If newSelected > -1 Then
                        FPLGrid.Row = newSelected
                    End If
                Next
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

    End Sub

#End Region

End Class
