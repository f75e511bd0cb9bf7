Imports SelnoTix.Foundation.ASWebServices
Imports SelnoTix.Utility.ASErrorHandling
Imports System.ComponentModel
Imports SelnoTix.Legacy
Imports ASInterfaces.UserInterfaces

Public Class TrayForm
    Private USENEWTRAYICON As Boolean = True
    Private BALOONTIMEOUT As Integer = 100 ' 1000 = 1sec

    Private MyGuid As String

    Dim MenuTextHash As New Hashtable

    Private WithEvents TrayMenu As New ContextMenu

    ' Handlers for the menu items (and thus the events)
    Dim CBHandler As New EventHandler(AddressOf LaunchCrewbriefing)
    Dim ExitHandler As New EventHandler(AddressOf EventExit)
    Dim PPSHandler As New EventHandler(AddressOf EventPPS)
    Dim DrawHandler As New DrawItemEventHandler(AddressOf EventDrawMenu)
    Dim MeasureHandler As New MeasureItemEventHandler(AddressOf EventMeasureMenu)
    Dim ControlPannelHandler As New EventHandler(AddressOf EventControlPannel)

    Dim LastStartupOfPPSControlPanel As Date = Now.AddDays(-1) 'prevent too fast restart of controlpanel
    Dim LastStartupOfPPSControlPanelSettings As Date = Now.AddDays(-1) 'prevent too fast restart of controlpanelsettings
    Private LogStartAndTimerActions As Boolean = False
    Private TimerCheckInstanceRunning As Boolean = False

    Private ReadOnly log As ASLog = ASLogManager.Instance.GetLogger(GetType(TrayForm))

    <STAThread()> _
    Public Shared Sub Main()
        Application.Run(My.Forms.TrayForm)
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        InitializeWebServiceFactories()
    End Sub

    Private Sub InitializeWebServiceFactories()
        WebServiceFactoryFacade.RegisterControlPanelService(Nothing)
    End Sub

    Private Sub TrayForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ASConfiguration.EApplication.StartApplication(SelnoTix.Domain.ManagerFactory.MManagerFactory.Instance)
        EApplicationAccessor.SetApplicationInstance(ASConfiguration.EApplication.Instance)
        ASLogManager.Instance.UseFileLog(IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.CurrentUserApplicationData, "PPSTray.log"), "All", "%date{dd-MM-yy HH:mm:ss} %-5level %logger [%thread] - %message%newline")

        LogStartAndTimerActions = TraySettings.LogStartAndTimerActions

        If LogStartAndTimerActions Then
            log.Info("Starting Tray")
        End If
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedToolWindow

        ' Set the dummy icon to ensure it is visible. Otherwise, after changing the real icon to NULL no menu or events will work on the dummy icon.
        LoadPPSTrayIcon()

        ' Otherwise the icon is not shown!
        Application.DoEvents()

        'get current version of tray
        Try
            TraySettings.TrayVersion = GetCurrentTrayVersion()
        Catch
        End Try

        'generate new Guid
        MyGuid = Guid.NewGuid().ToString()

        'set tray guid for current tray
        TraySettings.TrayGuid = MyGuid

        ' Now setup the real icon
        SetupTrayIcon()

        'set timer on to check other instances of tray running
        TimerCheckInstance.Enabled = True

        'Setup PPS Executable
        PPS2CBSettings.SetPPSExecutable()
    End Sub

    Private Sub LoadPPSTrayIcon()
        PPSTrayIcon.Icon = My.Resources.SELNOTIX_512x512
        PPSTrayIcon.Visible = True
    End Sub

    Private Sub SetupTrayIcon()
        Try
            If LogStartAndTimerActions Then
                log.Info("SetupTrayIcon")
            End If
            PPSTrayIcon.Icon = My.Resources.SELNOTIX_512x512
            PPSTrayIcon.Text = "PPS Tray Version " & GetCurrentTrayVersion()

            If USENEWTRAYICON Then
                PPSTrayIcon.ContextMenuStrip = ContextMenuStrip1
            Else
                PPSTrayIcon.ContextMenu = TrayMenu
            End If

            'check trayversion
            If TraySettings.CurrentVersion <> GetCurrentTrayVersion() Then
                TraySettings.CurrentVersion = GetCurrentTrayVersion()
            End If

            Application.DoEvents()
            PPSTrayIcon.Visible = True

        Catch ex As Exception
            MsgBox(ex.Message & " *** PLEASE CHECK SECURITY SETTINGS *** ", MsgBoxStyle.Critical, "Error setting up TrayIcon.")
            PPSTrayIcon.Visible = False
            End
        End Try
    End Sub

    Private Sub TimerCheckInstance_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerCheckInstance.Tick
        'prevent recursion
        If TimerCheckInstanceRunning = False Then
            Try
                TimerCheckInstanceRunning = True
                TimerCheckInstance.Interval = 2000

                If LogStartAndTimerActions Then
                    log.Info("Checking Guid")
                End If

                If TraySettings.TrayGuid <> "" Then
                    If TraySettings.TrayGuid <> MyGuid Then
                        'another tray is running ... we have to shut down    

                        Try
                            PPSTrayIcon.Visible = False
                        Catch
                        End Try
                        End
                    End If
                End If

                'Everything is fine then
                'check if network up/down
                Try
                    If My.Computer.Network.IsAvailable Then
                        PPSTrayIcon.Icon = My.Resources.SELNOTIX_512x512
                    Else
                        PPSTrayIcon.Icon = My.Resources.pps_offline
                    End If
                Catch
                    'not very likely happen
                    notify(100, "Trying to re-connect", "Connection interrupted", ToolTipIcon.Warning)
                End Try

                TimerCheckInstanceRunning = False
            Catch
                'dont do anything, just silently try again next time
            End Try
        End If
    End Sub

    Private Sub TrayMenuVisible(ByVal Visible As Boolean)
        If Visible Then
            TrayMenu.MenuItems.Clear()

            'menu items
            TrayMenu.MenuItems.Add(GetMenu("CB.BMP", "CrewBriefing WEB", CBHandler))

            'first check of PPS Program exist
            If PPS2CBSettings.PPSExecutable <> "" Then
                If TraySettings.ShowPPSStartIcon Then
                    TrayMenu.MenuItems.Add(GetMenu("PP.BMP", "PPS Main Program", PPSHandler))
                End If
            End If

            TrayMenu.MenuItems.Add(GetMenu("AX.BMP", "PPS Control Panel", ControlPannelHandler))


            TrayMenu.MenuItems.Add(GetMenu("EX.BMP", "Exit program", ExitHandler))
        Else
            TrayMenu.MenuItems.Clear()
        End If
    End Sub

    Public Function GetMenu(ByVal ImageName As String, ByVal MenuText As String, ByVal OnClick As EventHandler) As MenuItem
        Dim T As New MenuItem
            ' Since I need the menu item, not just the text I set the text field to the image file name. 
            ' View this as used abstract data type.
            T.Text() = ImageName


            ' DrawItem not "raised" unless OnClick is specified !
            AddHandler T.Click, OnClick

            T.OwnerDraw = True
            AddHandler T.MeasureItem, MeasureHandler
            AddHandler T.DrawItem, DrawHandler

            ' Add the menu text to the hash table. (Since it cannot be stored away in the abstract Menu.Text here ...
            ' Limited beyond belief... ;-)
            If Not MenuTextHash.Contains(ImageName) Then 'fix error where double buttons can occure
                MenuTextHash.Add(ImageName, MenuText)
            End If

            Return (T)
            ' ... end of GetMenu
    End Function

    Public Sub EventMeasureMenu(ByVal sender As Object, ByVal e As System.Windows.Forms.MeasureItemEventArgs)
        e.ItemHeight = 23 'gives space for the menu icon
        ' Width of text in menu. Not really necessary (as long as longer than text width ...)
        e.ItemWidth = 177
    End Sub


    Public Sub EventDrawMenu(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs)
        Dim MenuTextBrush As Brush

        ' If selected, use the highlighted text color (Generally "white")
        If ((e.State And DrawItemState.Selected) = DrawItemState.Selected) Then
            MenuTextBrush = New SolidBrush(SystemColors.HighlightText)
        Else
            ' Otherwise draw with menu text color
            MenuTextBrush = New SolidBrush(SystemColors.MenuText)
        End If

        ' Draws a (highlighted) rectangle if selected, and the icon on top
        e.DrawBackground()
        Try
            Select Case PPSTrayIcon.ContextMenu.MenuItems(e.Index).Text
                Case "UP.BMP"
                    e.Graphics.DrawImage(New Bitmap(My.Resources.UP), e.Bounds.X, e.Bounds.Y + 4)
                Case "CB.BMP"
                    e.Graphics.DrawImage(New Bitmap(My.Resources.CB), e.Bounds.X, e.Bounds.Y + 4)
                Case "PP.BMP"
                    e.Graphics.DrawImage(New Bitmap(My.Resources.PP), e.Bounds.X, e.Bounds.Y + 4)
                Case "AX.BMP"
                    e.Graphics.DrawImage(New Bitmap(My.Resources.AX), e.Bounds.X, e.Bounds.Y + 4)
                Case "EX.BMP"
                    e.Graphics.DrawImage(New Bitmap(My.Resources.EX), e.Bounds.X, e.Bounds.Y + 4)
                Case "FL.BMP"
                    e.Graphics.DrawImage(New Bitmap(My.Resources.FL), e.Bounds.X, e.Bounds.Y + 4)
                Case "ER.BMP"
                    e.Graphics.DrawImage(New Bitmap(My.Resources.ER), e.Bounds.X, e.Bounds.Y + 4)
            End Select
        Catch especial As Exception
            'do not print anything for any icon drawn not here.
        End Try

        e.Graphics.DrawString(CType(MenuTextHash(PPSTrayIcon.ContextMenu.MenuItems(e.Index).Text), String), e.Font(), MenuTextBrush, e.Bounds.X + 20, e.Bounds.Y + 2)
    End Sub

    Private Sub PPSTrayIcon_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles PPSTrayIcon.DoubleClick
        ' Just in case no menu is shown and then disappear on a doubleclick...
        notify(100, "Right click for menu.", "Please right-click to open the PPS Tray menu.", ToolTipIcon.Info)
    End Sub

    Private Sub TrayMenu_Popup(ByVal sender As Object, ByVal e As EventArgs) Handles TrayMenu.Popup
        Try
            TrayMenuVisible(True)
        Catch ex As Exception
            notify(BALOONTIMEOUT, "Error setting up Tray menu", ex.Message, ToolTipIcon.Error)
        End Try
    End Sub

    Private Sub ContextMenuStrip1_ItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles ContextMenuStrip1.ItemClicked
        Select Case e.ClickedItem.Name
            Case ToolStripMenuItemPPS.Name
                EventPPS(Me, e)
            Case ToolStripMenuItemCP.Name
                EventControlPannel(Me, e)
            Case ToolStripMenuItemCPSettings.Name
                EventControlPanelSettings(Me, e)
            Case ToolStripMenuItemExit.Name
                EventExit(Me, e)
        End Select
    End Sub

    Public Sub EventExit(ByVal sender As Object, ByVal e As System.EventArgs)
        If MsgBox("Are you sure you want to exit?", MsgBoxStyle.YesNo, "SELNOTIX PPS Windows Components.") = MsgBoxResult.Yes Then
            PPSTrayIcon.Visible = False
            End
        End If
    End Sub

    Public Sub EventPPS(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If New IO.FileInfo(MFileLocationsManager.Instance.GetPPS8ProgramExeFilePath()).Exists Then
                Programs.StartFlightPlanningSystem()
            Else
                notify(BALOONTIMEOUT, "Error", "PPS FlightPlanningSystem not found", ToolTipIcon.Error)
            End If
        Catch ex As Exception
            notify(BALOONTIMEOUT, "Error running PPS Program", ex.Message, ToolTipIcon.Error)
            Return
        End Try
    End Sub

    Public Sub StartPPSPriceCalc(ByVal user As IUser)
        Try
            Programs.StartPriceCalc(user)
        Catch ex As Exception
            notify(BALOONTIMEOUT, "Error running PPS Program", ex.Message, ToolTipIcon.Error)
        End Try
    End Sub
    
    ''' <summary>
    ''' Launches Crewbriefing in default browser.
    ''' </summary>
    Public Sub LaunchCrewbriefing(sender As Object, e As EventArgs)
        'If not previously set by explicitly clicking a CrewBriefing Item of the Menu -> via EventArgs
        LaunchCrewbriefing(PPS2CBSettings.GetCurrentUser())
    End Sub

    ''' <summary>
    ''' Launches Crewbriefing in default browser.
    ''' </summary>
    Public Sub LaunchCrewbriefing(Optional user As IUser = Nothing)
        Try
            'Result as string
            Dim csUrl As String = ""

            If user Is Nothing Then
                user = PPS2CBSettings.GetCurrentUser
            End If

            csUrl = WebServiceFactoryFacade.GetControlPanelService.GetCrewBriefingFlightMenuLink(user)

            Process.Start(csUrl)

        Catch ex As Exception
        End Try

    End Sub

    Public Sub EventControlPannel(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If LastStartupOfPPSControlPanel > Now.AddSeconds(-10) Then
                notify(100, "Starting Control Panel", "Please wait", ToolTipIcon.Info)
            End If

            Me.UseWaitCursor = True

            LastStartupOfPPSControlPanel = Now

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Unable to run the SELNOTIX Control Panel program.")
        Finally
            Me.UseWaitCursor = False
        End Try
    End Sub

    Public Sub EventControlPanelSettings(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If LastStartupOfPPSControlPanelSettings > Now.AddSeconds(-10) Then
                notify(100, "Starting Control Panel", "Please wait", ToolTipIcon.Info)
            End If

            Me.UseWaitCursor = True

            LastStartupOfPPSControlPanelSettings = Now

            Programs.StartControlPanelSettingsProgram("")
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Unable to run the SELNOTIX Control Panel Settings program.")
        Finally
            Me.UseWaitCursor = False
        End Try
    End Sub

    Public Sub notify(ByVal Timeout As Integer, ByVal tipTitle As String, ByVal tipText As String, ByVal tipIcon As System.Windows.Forms.ToolTipIcon, Optional ShowAsMessageBoxIfNotSilent As Boolean = False)
        Try
            If PPS2CBSettings.ForceSilent = False AndAlso ShowAsMessageBoxIfNotSilent Then
                Select Case tipIcon
                    Case ToolTipIcon.Error
                        MessageBox.Show(tipTitle, tipText, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Case ToolTipIcon.Warning
                        MessageBox.Show(tipTitle, tipText, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Case ToolTipIcon.Info
                        MessageBox.Show(tipTitle, tipText, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Case Else
                        MessageBox.Show(tipTitle, tipText, MessageBoxButtons.OK, MessageBoxIcon.None)
                End Select
            Else
                PPSTrayIcon.ShowBalloonTip(Timeout, tipTitle, tipText, tipIcon)
            End If
            log.InfoFormat("Notify {0} {1} {2}", tipTitle, tipText, tipIcon.ToString)
        Catch
        End Try
    End Sub

    Dim CurrentVersion As String = ""

    Private Function GetCurrentTrayVersion() As String
        If CurrentVersion = "" Then
            CurrentVersion = FileVersionInfo.GetVersionInfo(Application.ExecutablePath).FileVersion

            If CurrentVersion IsNot Nothing AndAlso CurrentVersion.Contains(".") Then
                CurrentVersion = CurrentVersion.Substring(0, CurrentVersion.LastIndexOf("."))
            End If
        End If
        Return CurrentVersion
    End Function

    Private Sub ContextMenuStrip1_Opening(sender As Object, e As CancelEventArgs) Handles ContextMenuStrip1.Opening
        Try
            ContextMenuStrip1.Items(ToolStripMenuItemLiveUpdate.Name).Visible = False

            'CheckIfPPSIsInstalled->shorten
            If New IO.FileInfo(MFileLocationsManager.Instance.GetPPS8ProgramExeFilePath()).Exists Then
                If TraySettings.ShowPPSStartIcon Then
                    ContextMenuStrip1.Items(ToolStripMenuItemPPS.Name).Visible = True
                    ContextMenuStrip1.Items(ToolStripMenuItemPPS.Name).Text = "Flight Planning System"
                Else
                    ContextMenuStrip1.Items(ToolStripMenuItemPPS.Name).Visible = False
                End If
            Else
                ContextMenuStrip1.Items(ToolStripMenuItemPPS.Name).Visible = False
            End If

            Dim CBUsers As ICollection(Of IUser) = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetAllInstalledUsers

            If New IO.FileInfo(IO.Path.Combine(SelnoTix.Legacy.MFileLocationsManager.Instance.PPSPriceCalcProgramPath, SelnoTix.Legacy.PPS2CBSettings.GetPPSPriceCalcFileName)).Exists Then
                CreateUserSpecificToolStripItems(ToolStripMenuItemPPSPriceCalc, CBUsers)
                ContextMenuStrip1.Items(ToolStripMenuItemPPSPriceCalc.Name).Visible = True
            Else
                ContextMenuStrip1.Items(ToolStripMenuItemPPSPriceCalc.Name).Visible = False
            End If

            CreateUserSpecificToolStripItems(ToolStripMenuItemCB, CBUsers)

            If MSettingsManager.Instance.GetSettingsLegacyType = SettingsLegacyTypes.CP Then
                ContextMenuStrip1.Items(ToolStripMenuItemCP.Name).Visible = True
            Else
                ContextMenuStrip1.Items(ToolStripMenuItemCP.Name).Visible = False
            End If

            If MSettingsManager.Instance.GetSettingsLegacyType = SettingsLegacyTypes.CP Then
                ContextMenuStrip1.Items(ToolStripMenuItemErops.Name).Visible = True
            Else
                ContextMenuStrip1.Items(ToolStripMenuItemErops.Name).Visible = False
            End If
        Catch
        End Try
    End Sub
    Private Sub CreateUserSpecificToolStripItems(ByVal ToolStripMenuItem As ToolStripMenuItem, CBUsers As ICollection(Of IUser))
        Try
            Dim PPSPriceCalc As Integer = 0

            If ToolStripMenuItem.Name.StartsWith("ToolStripMenuItemPPSPriceCalc") Then
                PPSPriceCalc = 1
            End If

            If CBUsers.Count = 1 Then
                For Each User As IUser In CBUsers.OrderBy(Function(x) x)
                    If String.IsNullOrEmpty(User.CurrentAccount.ICAO_ID) = False Then

                        If PPSPriceCalc = 1 Then
                            RemoveHandler ToolStripMenuItem.Click, AddressOf PPSPriceCalc_ToolStripItemClickHandler
                            AddHandler ToolStripMenuItem.Click, AddressOf PPSPriceCalc_ToolStripItemClickHandler
                        Else
                            RemoveHandler ToolStripMenuItem.Click, AddressOf CB_ToolStripItemClickHandler
                            AddHandler ToolStripMenuItem.Click, AddressOf CB_ToolStripItemClickHandler

                        End If


                    End If
                Next
            Else
                For Each User As IUser In CBUsers.OrderBy(Function(x) x)
                    Dim ICAO_ID As String = User.CurrentAccount.ICAO_ID
                    Dim UserName As String = User.UserName.UserName

                    If String.IsNullOrEmpty(ICAO_ID) = False Then
                        Dim MenuItemText As String = String.Format("{0} {1}", ICAO_ID, UserName)
                        If DoesToolStripMenuItemContainItem(ToolStripMenuItem, MenuItemText) = False Then
                            Dim NewItem As ToolStripItem = ToolStripMenuItem.DropDownItems.Add(MenuItemText, ToolStripMenuItem.Image)

                            If PPSPriceCalc = 1 Then
                                AddHandler NewItem.Click, AddressOf PPSPriceCalc_ToolStripItemClickHandler
                            Else
                                AddHandler NewItem.Click, AddressOf CB_ToolStripItemClickHandler
                            End If
                        End If
                    End If
                Next
            End If
        Catch
        End Try
    End Sub

    Private Sub CB_ToolStripItemClickHandler(sender As Object, e As EventArgs)
        If TypeOf (sender) Is ToolStripItem Then
            Dim tsItem As ToolStripItem = CType(sender, ToolStripItem)

            If String.IsNullOrEmpty(tsItem.Text) = False Then
                Dim Username As String = tsItem.Text.Substring(4)
                'start cb for user from tstooltip 
                LaunchCrewbriefing(MSettingsManager.Instance.GetInstalledUserByUsername(Username))
            Else
                LaunchCrewbriefing(MSettingsManager.Instance.GetCurrentUser)
            End If
        End If
    End Sub

    Private Sub PPSPriceCalc_ToolStripItemClickHandler(sender As Object, e As EventArgs)
        If TypeOf (sender) Is ToolStripItem Then
            Dim tsItem As ToolStripItem = CType(sender, ToolStripItem)

            If String.IsNullOrEmpty(tsItem.Text) = False Then
                Dim Username As String = tsItem.Text.Substring(4)
                'start price calc for user from tstooltip 
                StartPPSPriceCalc(MSettingsManager.Instance.GetInstalledUserByUsername(Username))
            Else
                StartPPSPriceCalc(MSettingsManager.Instance.GetCurrentUser)
            End If
        End If
    End Sub


    Private Function DoesToolStripMenuItemContainItem(ByVal ToolStripMenuItem As ToolStripMenuItem, ByVal ItemText As String) As Boolean
        For Each tsItem As ToolStripItem In ToolStripMenuItem.DropDownItems
            If tsItem.Text = ItemText Then
                Return True
            End If
        Next
        Return False
    End Function

End Class
