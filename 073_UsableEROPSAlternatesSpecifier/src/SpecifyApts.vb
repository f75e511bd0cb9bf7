' Lets the user tick airports as usable ETOPS alternates and writes the ticked ICAO codes, comma
' separated, to a current-list file in a communication directory. Online, it runs a chain of
' asynchronous web service calls. Area names fill the dropdown, the chosen area's ICAO list is
' fetched, codes, names and headings fill the grid, and then WX and NOTAMs for every ICAO in the
' grid are shown with bold headings in two rich text boxes. Offline, it works from the
' current-list file alone, with ICAO-only rows. Form fields carry the state these callbacks share:
' the connection status, the current and previous airport ICAO, the current area name, and the
' datasets bound to the dropdown and the grid. A timer restarted after each WX or NOTAMs load
' marks the shown data as expired, and most later service failures show a message and exit the
' application.
Imports System.IO
Imports System.ComponentModel
Imports System.Text
Imports ASInterfaces.UserInterfaces
Imports SelnoTix.Legacy
Imports SelnoTix.Foundation.ASWebServices
Imports SelnoTix.Foundation.ASWebServices.Interfaces
Imports SelnoTix.Foundation.ASWebServices.EROPSAltsSpecifierServiceReference
Imports SelnoTix.Foundation.ASWebServices.CrewBriefingUserServiceReference
Imports SelnoTix.Foundation.ASWebServices.WXDataServiceReference

''' <summary>
''' The form keeps one grid of airports for whichever list the area dropdown selects. Every load
''' path clears or replaces c_dsEROPSAreaApts and rebinds dgrApts to its first table, so code that
''' reads rows must wait until a load has completed and then go through that table or the grid.
''' </summary>
Public Class SpecifyApts

#Region "Web Service Call and Provided Enumerations"

    ''' <summary>
    ''' Offline works from the current-list file only, ConnectionAttempt disables editing after the
    ''' user declined offline mode, and Online enables the full web-backed UI. SetUIMode switches
    ''' the controls on these values.
    ''' </summary>
    Public Enum WebConnectionStatus As Integer
        Offline
        ConnectionAttempt
        Online
    End Enum

    ''' <summary>
    ''' InfoType:
    ''' </summary>
    Public Enum InfoType
        ''' <summary>
        ''' Chooses which rich text box ScrollToAptHdg positions: the WX box, the NOTAMs box, or
        ''' both after the grid selection changes.
        ''' </summary>
        WX
        NOTAMs
        BothWXAndNOTAMs
    End Enum

#End Region

#Region "Class Variables and Initialization"

    ''' <summary>
    ''' User details:
    ''' </summary>
    Private c_User As IUser
    ''' <summary>
    ''' Username, password and PPS name are read from the current account in SpecifyApts_Shown, and
    ''' an empty value for any of them ends the application there. The username and password are
    ''' later passed to the crew briefing user service in asyncGetCBUser.
    ''' </summary>
    Private c_UserName As String
    Private c_sPW As String
    Private c_sPPSName As String

    ''' <summary>
    ''' Initiate class data:
    ''' </summary>
    Private c_boInitialLoadOfAreaNames As Boolean = True
    ''' <summary>
    ''' Starts as the current-list pseudo entry, so the first area-names callback checks this name
    ''' against the loaded names instead of taking the empty-name branch. ShowAptAreasManagerDialog
    ''' may overwrite it with a renamed area so that the next reload reselects that area.
    ''' </summary>
    Private c_sCurrentAreaName As String = "[ Current list (from file) ]"
    ''' <summary>
    ''' ICAO of the airport whose row is current, and the target of WX and NOTAMs scrolling.
    ''' UpdateCurrentAptICAO changes it only when both the old and the new value are non-empty, so
    ''' the load callbacks seed it from the grid's current row while it is still empty.
    ''' </summary>
    Private c_sCurrentAptICAO As String
    ''' <summary>
    ''' The ICAO displaced by the last change of c_sCurrentAptICAO. dgrApts_Sorted uses it to
    ''' restore the current airport after a sort and then clears it.
    ''' </summary>
    Private c_sPreviousAptICAO As String
    ''' <summary>
    ''' Search offset into a rich text box. ApplyAptHeadingStyle returns the end of the heading it
    ''' bolded, and the WX and NOTAMs callbacks feed that value back in, so each heading search
    ''' starts past the previous heading. Being Shared, it is one value for all instances, and each
    ''' fill resets it to zero before and after.
    ''' </summary>
    Private Shared c_iStartNewHdgSearchAt As Integer = 0

    ''' <summary>
    ''' Data structures:
    ''' </summary>
    Private c_dsEROPSAreaNames As DataSet
    ''' <summary>
    ''' Bound to dgrApts, with the Usable flag in column 0. Online, the other columns are IATA,
    ''' ICAO, Name and AptHeading; offline, rows carry only the ICAO, in column 1 (see AddDataRow).
    ''' </summary>
    Private c_dsEROPSAreaApts As DataSet

    ''' <summary>
    ''' Page content settings:
    ''' </summary>
    Private c_sAptEdit_MatchingIATA_forValidAptFieldEntry As String
    ''' <summary>
    ''' After a successful code lookup these hold the counterpart code and the airport name returned
    ''' by the service, which are copied into the new grid row.
    ''' </summary>
    Private c_sAptEdit_MatchingICAO_forValidAptFieldEntry As String
    Private c_sAptEdit_MatchingName_forValidAptFieldEntry As String

    ''' <summary>
    ''' Web connectivity defaults:
    ''' </summary>
    Private c_sWSConnectionErrMsg As String = "Could not reach SELNOTIX via internet - please check your internet access and" & vbCrLf & _
                                              "PPS Control Panel proxy settings - then use 'Connect' button to try to connect"
    Private c_sWSConnectionLostErrMsg As String = "Your connection to SELNOTIX via internet has been lost." & vbCrLf & _
                                                  "Please use 'OK' button to close the PPS ETOPS Alternates Specifier." & vbCrLf & _
                                                  "You may wish to re-launch PPS ETOPS Alternates Specifier and select offline mode."


    ''' <summary>
    ''' WX and NOTAM feeds in db for any ataps removed from / added to an area will be cleared away at next db cache clear down. In the meantime, if anyones app instances have loaded and are displaying such data for areas that still persist, then (unless reload / refresh is initiated) this will go unnoticed on their gui's - this may be considered 'outdated information'. Therefore we will:
    ''' 1. Offload individual apt WX and NOTAMs gathering to a background thread.
    ''' 2. Have the software add a 15 min timer countdown test to check whether the WX and NOTAM data loaded still contains data for the current using user aparts (maintained aware via a data update event).
    '''    Where no data found, use a display msg in the WX and NOTAM panels indicating outdated information as reason why nothing is displayed there (and suggesting reload action as the way forward).
    ''' </summary>
    Private c_sNoAreaAptsFoundMsg As String = "No airports found for ATOPS area"
    ''' <summary>
    ''' Shown in both outdated-information labels: AreaAptsChanged after an ad hoc airport is added,
    ''' and InfoExpired when Timer1 fires while the grid has rows. Both end with the reload hint.
    ''' </summary>
    Private c_sReloadMsg As String = "Use 'Reload WX & NOTAMs' button above for updated information."
    Private c_sAreaAptsChangedMsg As String = "Airports in ETOPS area have changed." & vbCrLf & vbCrLf & c_sReloadMsg
    Private c_sInfoExpiredMsg As String = "Information has expired (more than 15 minutes old)." & vbCrLf & vbCrLf & c_sReloadMsg

    ''' <summary>
    ''' WX datagateway web connectivity variables:
    ''' </summary>
    Private c_boInitialWSConnectionAttempt As Boolean = True
    ''' <summary>
    ''' Holds a WebConnectionStatus value in a String and is compared with the enum members
    ''' throughout. It is set by the area-names call, by its failure handler and by its callback.
    ''' </summary>
    Private c_sWebConnStatus As String

    ''' <summary>
    ''' Button text for the tab select specified usables buttons:
    ''' </summary>
    Private c_sSelectAllBtnTxt As String = "Select All"
    ''' <summary>
    ''' The current text of btnSelectAll decides which way btnSelectAll_Click ticks the rows.
    ''' ToggleCmdControl_UpdateTextAndTooltip flips the button between these two texts and their
    ''' matching tooltips.
    ''' </summary>
    Private c_sDeSelectAllBtnTxt As String = "De-select All"
    Private c_sSelectAllTooltipTxt As String = "Select All Airports - i.e. mark all airports as usable ETOPS alternates"
    Private c_sDeSelectAllTooltipTxt As String = "De-select All Airports - i.e. unmark all airports as usable ETOPS alternates"

    ''' <summary>
    ''' Does user have company settings admin rights (set to true only if call to web service, that didn't fail, reports so - false in offline mode):
    ''' </summary>
    Private c_boCompanySettingsAdminRights As Boolean = False

    ''' <summary>
    ''' Common dir for all data passed:
    ''' </summary>
    Private c_CommDir As String

    ''' <summary>
    ''' Set only when InitializeCommDir(iniFilePath) loads an ini file successfully. AreaApts_Load
    ''' then skips its own directory search, so a caller that passes the ini path before the form
    ''' loads keeps that directory.
    ''' </summary>
    Private c_HasCommDirBeenInitialized As Boolean

#End Region

#Region "Initial Window Load"
    ''' <summary>
    ''' Registers the shared thread-exception handler, then resolves the communication directory
    ''' unless a caller already did. btnDefault is collapsed to zero width, so it cannot be seen but
    ''' stays on the form.
    ''' </summary>
    Private Sub AreaApts_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AddHandler System.Windows.Forms.Application.ThreadException, AddressOf Main.UnhandledEvents

        If Not c_HasCommDirBeenInitialized Then
            InitializeCommDir()
        End If

        Me.Visible = True
        btnDefault.Width = 0
    End Sub

    ''' <summary>
    ''' Scans every command-line argument, the program path included, for an existing .ini file and
    ''' uses the first match; with no match the directory falls back to the PPS temp directory.
    ''' Example: the arguments "C:\app\x.exe" and "C:\run\flight.ini" select the second.
    ''' </summary>
    Private Sub InitializeCommDir()
        Dim args() As String = System.Environment.GetCommandLineArgs()
        If args.Count > 0 Then
            For Each arg As String In args
                If IsIniFile(arg) Then
                    InitializeCommDir(arg)
                    Exit Sub
                End If
            Next
        End If
        c_CommDir = PPS2CBSettings.PPSTempDir
    End Sub

    ''' <summary>
    ''' On a successful ini load the title changes from "Current List" to "Current Flight" and the
    ''' initialized flag is set. A load that fails with an exception throws out of here. A path that
    ''' is not an ini file returns False and changes nothing.
    ''' </summary>
    Public Sub InitializeCommDir(ByVal iniFilePath As String)
        If LoadStartupDataFromIniFile(iniFilePath) Then
            Me.Text = Me.Text.Replace("Current List", "Current Flight")
            c_HasCommDirBeenInitialized = True
        End If
    End Sub

    ''' <summary>
    ''' Accepts only a non-empty path that contains ":\" and ".ini" (in any case) and names an
    ''' existing file. Example: "C:\data\run.INI" passes if the file exists, while "run.ini" and a
    ''' path starting with "\\" fail the ":\" test. Any exception from FileInfo yields False.
    ''' </summary>
    Private Function IsIniFile(ByVal value As String) As Boolean
        Dim retVal As Boolean = False
        Try
            If String.IsNullOrEmpty(value) Then
                Return False 'early exit
            End If
            If value.IndexOf(":\") < 0 OrElse value.ToLower.IndexOf(".ini") < 0 Then
                Return False 'early exit
            End If
            If (New IO.FileInfo(value)).Exists Then
                retVal = True
            End If
        Catch
        End Try
        Return retVal
    End Function

    ''' <summary>
    ''' Reads the ini file line by line and matches the "OUTPUTDIR;" and "CURRENTAPTLIST;" prefixes
    ''' without regard to case; when a prefix repeats, the last line wins. Example: "OutputDir;
    ''' C:\comm " sets c_CommDir to "C:\comm". Every exception, the missing-directory one included,
    ''' is rethrown as a new Exception carrying the original text.
    ''' </summary>
    Private Function LoadStartupDataFromIniFile(ByVal iniFile As String) As Boolean
        Dim retVal As Boolean = False
        Dim strFile As String = ""
        Dim currentListICAOs As String = ""
        Try
            If Not Me.IsIniFile(iniFile) Then
                Return retVal 'early exit
            End If

            strFile = IO.File.ReadAllText(iniFile)
            Dim sReader As New IO.StringReader(strFile)
            Dim strLine As String = sReader.ReadLine()
            While strLine IsNot Nothing
                Dim outputDirPrefix As String = "OUTPUTDIR;"
                If strLine.ToUpperInvariant.StartsWith(outputDirPrefix) Then
                    Dim strOutputDir As String = strLine.Substring(outputDirPrefix.Length).Trim()
                    ' The directory must already exist, because the file written below and the
                    ' list saved later both go into it.
                    If Not IO.Directory.Exists(strOutputDir) Then
                        Throw New Exception(String.Format("Error loading startup data from ini file. The OutputDir {0} doesn't exist", strOutputDir))
                    End If
                    c_CommDir = strOutputDir
                End If

                Dim currentListPrefix As String = "CURRENTAPTLIST;"
                If strLine.ToUpperInvariant.StartsWith(currentListPrefix) Then
                    currentListICAOs = strLine.Substring(currentListPrefix.Length).Trim()
                End If

                strLine = sReader.ReadLine()
            End While

            ' Without an OUTPUTDIR line the PPS temp directory is used, the same fallback as
            ' InitializeCommDir.
            If String.IsNullOrEmpty(c_CommDir) Then
                c_CommDir = PPS2CBSettings.PPSTempDir
            End If

            'Use currentListIcaos stored in the ini file to create eropsAlt.txt if it doesn't exist. This is useful for testing as you can store all months icao lists in the ini file without having to delete then all but one eropsAlt.txt files.
            If Not String.IsNullOrEmpty(currentListICAOs) AndAlso Not Me.DoesCurrentListExist Then
                ' An existing list file is left untouched. The ini list is written as it stands,
                ' so it must use the comma or line-break separated ICAO format that
                ' GetICAOsFromFile parses.
                IO.File.WriteAllText(GetCurrentListFileInfo.FullName, currentListICAOs)
            End If

            retVal = True
        Catch ex As Exception
            Throw New Exception(ex.ToString())
        End Try
        Return retVal
    End Function

    ''' <summary>
    ''' Returns False when the directory is missing or any exception occurs, so callers treat an
    ''' unreadable location the same as a missing file.
    ''' </summary>
    Private Function DoesCurrentListExist() As Boolean
        Dim retVal As Boolean = False
        Try
            If Not IO.Directory.Exists(c_CommDir) Then
                Return False 'early exit
            End If

            Dim airportsFile As IO.FileInfo = GetCurrentListFileInfo()
            If airportsFile.Exists Then
                retVal = True
            End If
        Catch
        End Try
        Return retVal
    End Function

    ''' <summary>
    ''' Returns the trimmed file text, or an empty string when DoesCurrentListExist is False.
    ''' </summary>
    Private Function ReadCurrentList() As String
        Dim retVal As String = ""
        If DoesCurrentListExist() Then
            retVal = IO.File.ReadAllText(GetCurrentListFileInfo.FullName).Trim()
        End If
        Return retVal
    End Function

    ''' <summary>
    ''' The list file name comes from MFileLocationsManager and is always combined with c_CommDir,
    ''' so reads and writes follow whichever directory initialization chose.
    ''' </summary>
    Private Function GetCurrentListFileInfo() As System.IO.FileInfo
        Return New IO.FileInfo(IO.Path.Combine(c_CommDir, MFileLocationsManager.Instance.EROPSAltTxtFileName))
    End Function

    ''' <summary>
    ''' Each credential check exits the application on failure and then returns, because
    ''' Application.Exit only starts shutdown and would otherwise let the loading steps below run.
    ''' The Usable column is added and the area-name load started only after all five checks pass.
    ''' </summary>
    Private Sub SpecifyApts_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        '1. Test the CB Credentials:
        Dim iAccount As ASInterfaces.UserInterfaces.IAccount = PPS2CBSettings.GetCurrentAccount()

        If iAccount Is Nothing OrElse iAccount.Name = "None" Or iAccount.Name = "" Then
            InvalidCredentialsMsgAndExitApp()

            Exit Sub
        End If

        c_User = PPS2CBSettings.GetCurrentUser()

        If c_User Is Nothing Then
            InvalidCredentialsMsgAndExitApp()

            Exit Sub
        End If

        c_UserName = PPS2CBSettings.Username(iAccount)
        If c_UserName = "" Then
            InvalidCredentialsMsgAndExitApp()

            Exit Sub
        End If

        c_sPW = PPS2CBSettings.Password(iAccount)
        If c_sPW = "" Then
            InvalidCredentialsMsgAndExitApp()

            Exit Sub
        End If

        c_sPPSName = PPS2CBSettings.PPSName(iAccount)
        If c_sPPSName = "" Then
            InvalidCredentialsMsgAndExitApp()

            Exit Sub
        End If

        '2. Create column in datagridview for display of 'Usable' check box field:
        AddChkBoxClmnToDataGridView()

        '3. Display loading data message:
        dgrApts.UseWaitCursor = True
        lblLoadingData.Visible = True
        ' The wait cursor and loading label stay up until a load callback or a failure path clears
        ' them. DoEvents lets them paint before the web call blocks.
        System.Windows.Forms.Application.DoEvents()

        '4. Load the area names list:
        asyncGetEROPSAreaNamesFromDB()
    End Sub

    ''' <summary>
    ''' Shows the rejection message and begins application shutdown, so callers must return
    ''' immediately afterwards.
    ''' </summary>
    Private Sub InvalidCredentialsMsgAndExitApp()
        MessageBox.Show("User credentials were rejected." & vbCrLf & vbCrLf &
                        "Please use 'OK' button to close the PPS ETOPS Alternates Specifier" & vbCrLf &
                        "and then enter valid credentials in PPS Control Panel.",
                        "Invalid User Credentials - PPS ETOPS Alternates Specifier", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Application.Exit()
    End Sub
#End Region

#Region "ComboBox and DataGridView Control Event Handlers - Controls Initial Data Load Atomic Process Chain"
    ''' <summary>
    ''' A new selection clears the message label and returns the Select All toggle to its select
    ''' state, since the newly loaded rows start unticked. Online, both panes are cleared, but a
    ''' load starts only once c_boInitialLoadOfAreaNames is False; this keeps the dropdown binding
    ''' in the names callback and in ReloadAreas from starting loads. Offline, the file-only loader
    ''' runs every time.
    ''' </summary>
    Private Sub ddlEROPSArea_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlEROPSArea.SelectedIndexChanged
        DisplayInfoLabel("")

        'Reset those buttons back to their default setting - after any area name selected change:
        If btnSelectAll.Text = c_sDeSelectAllBtnTxt Then
            ToggleCmdControl_UpdateTextAndTooltip(btnSelectAll, ToolTip1,
                                                  c_sSelectAllBtnTxt, c_sDeSelectAllBtnTxt,
                                                  c_sSelectAllTooltipTxt, c_sDeSelectAllTooltipTxt)
        End If


        If c_sWebConnStatus = WebConnectionStatus.Online Then
            ClearInfo()
            ClrOutdatedInfoMsgs()

            If c_boInitialLoadOfAreaNames = False Then
                LoadDataAsAppropriate()
            End If
        Else
            LoadDataAsAppropriate_OfflineMode()
        End If
    End Sub

    ''' <summary>
    ''' Online only, keeps both panes scrolled to the current airport's heading as the grid
    ''' selection moves.
    ''' </summary>
    Private Sub dgrApts_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgrApts.SelectionChanged
        If c_sWebConnStatus = WebConnectionStatus.Online Then
            ScrollToAptHdg(InfoType.BothWXAndNOTAMs)
        End If
    End Sub

    ''' <summary>
    ''' Fires after Timer1's interval, which each WX or NOTAMs callback restarts. If the grid has
    ''' airports, it wipes both panes and shows the expired message, so displayed data does not
    ''' outlive one interval without a reload.
    ''' </summary>
    Private Sub Timer1_Tick_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        If c_dsEROPSAreaApts.Tables(0).Rows.Count > 0 Then
            ClearWXNOTAMsInfo(c_sInfoExpiredMsg)
        End If
    End Sub

    ''' <summary>
    ''' Records the ICAO of each row entered; UpdateCurrentAptICAO moves the old value into
    ''' c_sPreviousAptICAO.
    ''' </summary>
    Private Sub dgrApts_RowEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgrApts.RowEnter
        UpdateCurrentAptICAO(dgrApts.Item("ICAO", e.RowIndex).Value)
    End Sub

    ''' <summary>
    ''' If a RowEnter raised while the rows reordered replaced the current ICAO, the displaced value
    ''' sits in c_sPreviousAptICAO. This puts it back as current, clears the previous value and
    ''' reselects that airport's row in the column the user was on.
    ''' </summary>
    Private Sub dgrApts_Sorted(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgrApts.Sorted
        UpdateCurrentAptICAO(c_sPreviousAptICAO, True)
        SetCurrentCell(c_sCurrentAptICAO, dgrApts.CurrentCell.ColumnIndex)
    End Sub

    ''' <summary>
    ''' Clicking a Usable box clears any stale save or error message from the label.
    ''' </summary>
    Private Sub dgrApts_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgrApts.CellContentClick
        DisplayInfoLabel("")
    End Sub
#End Region

#Region "Other GUI Control Event Handlers"

    ''' <summary>
    ''' Enter in the code box runs the add action only while btnAddApt is enabled, that is, with 3
    ''' or 4 characters typed. Handled stops the key from reaching the textbox.
    ''' </summary>
    Private Sub txtNewAptIATAorICAO_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtNewAptIATAorICAO.KeyPress
        If e.KeyChar = CChar(Microsoft.VisualBasic.ChrW(Keys.Return)) Then
            If btnAddApt.Enabled = True Then
                btnAddApt_ActionOf()
            End If

            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' btnAddApt is enabled only for 3 characters (IATA) or 4 (ICAO). Example: "EGL" and "EGLL"
    ''' enable it, while "EG" and "EGLLX" disable it.
    ''' </summary>
    Private Sub txtNewAptIATAorICAO_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNewAptIATAorICAO.TextChanged
        If txtNewAptIATAorICAO.Text <> "" And (Len(txtNewAptIATAorICAO.Text) = 3 Or Len(txtNewAptIATAorICAO.Text) = 4) Then
            btnAddApt.Enabled = True
        Else
            btnAddApt.Enabled = False 'ensure it is disabled if textbox contains any other length value
        End If
    End Sub

#End Region

#Region "EROPS Area and Apt Names Retrieval"

#Region "Get Area Names:"

    ''' <summary>
    ''' Starts the load chain: a synchronous TestConnect echo must return "test" before the
    ''' asynchronous names call is sent, and a successful echo writes "1" to the label. If the echo
    ''' throws, the user is offered offline mode (Yes) or a disabled retry state (No or Cancel) only
    ''' while the label text equals the literal checked. After any successful echo the label holds
    ''' "1", so later failures count as a lost connection and exit the application.
    ''' </summary>
    Public Sub asyncGetEROPSAreaNamesFromDB()
        DisplayInfoLabel("Loading ETOPS area names from database - please wait...")
        Using oWS As IEROPSAltsSpecifierService = WebServiceFactoryFacade.GetEROPSAltsSpecifierService()
            Try
                Dim cmt As String = oWS.TestConnect("test")
                If cmt = "test" Then
                    lblWSConnectionAchievedAtLeastOnce.Text = "1"

                    AddHandler oWS.Client.GetEROPSAreaNamesFromDBCompleted,
                        New EventHandler(Of SelnoTix.Foundation.ASWebServices.EROPSAltsSpecifierServiceReference.GetEROPSAreaNamesFromDBCompletedEventArgs)(AddressOf Me.oWS_GetEROPSAreaNamesFromDBCompleted)
                    oWS.GetEROPSAreaNamesFromDBAsync(True, c_User)
                End If
            Catch ex As Exception
                If lblWSConnectionAchievedAtLeastOnce.Text = "lblWSConnectionAchievedAtLeastOnce=0" Then
                    Dim iUserInput As DialogResult = MessageBox.Show("Could not connect to SELNOTIX via internet." & vbCrLf & vbCrLf &
                                                                     "Do you want to work in offline mode, i.e. edit current list of ICAOs only?",
                                                                     "No Connection Via Internet - PPS ETOPS Alternates Specifier", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)

                    If iUserInput = System.Windows.Forms.DialogResult.Yes Then
                        c_sWebConnStatus = WebConnectionStatus.Offline
                        SetUIMode()
                    Else
                        c_sWebConnStatus = WebConnectionStatus.ConnectionAttempt
                        SetUIMode()
                    End If
                Else
                    MessageBox.Show(c_sWSConnectionLostErrMsg, "Connection Via Internet Lost - PPS ETOPS Alternates Specifier", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Application.Exit()
                End If
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Switches to Online before binding, then binds the dropdown while c_boInitialLoadOfAreaNames
    ''' is still True, so the SelectedIndexChanged raised by binding starts no load. Afterwards it
    ''' picks what to load: the empty-name branch loads the file list, a name missing from the new
    ''' names triggers one more full reload using the dropdown's text, and a name that is present is
    ''' reselected and loaded. A binding failure exits the application.
    ''' </summary>
    Public Sub oWS_GetEROPSAreaNamesFromDBCompleted(ByVal sender As Object, ByVal e As GetEROPSAreaNamesFromDBCompletedEventArgs)
        Main.CheckForWSUserCredentialsRejectionInfo_DS(e.Result)
        c_dsEROPSAreaNames = e.Result

        '1. Set web connection status back to fully online:
        c_sWebConnStatus = WebConnectionStatus.Online
        SetUIMode()

        '2. Add area names to the dropdown list:
        Try
            With ddlEROPSArea
                .DataSource = c_dsEROPSAreaNames.Tables(0)
                .DisplayMember = "AreaName"
                .ValueMember = "AreaName"
            End With
        Catch ex As Exception
            MessageBox.Show("Failure loading ETOPS area names." & vbCrLf &
                            "Please use 'OK' button to close the PPS ETOPS Alternates Specifier.",
                            "Unexpected Error - PPS ETOPS Alternates Specifier", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Application.Exit()
        End Try

        '3. Load areas airports and any ad hoc apts:
        c_boInitialLoadOfAreaNames = False


        ' The ReloadAreas branch first sets c_sCurrentAreaName to the dropdown text, so the
        ' repeated callback normally finds that name and takes the reselect branch.
        If c_sCurrentAreaName = "" Then
            'Load current airport list from the single place file.
            c_sCurrentAreaName = ddlEROPSArea.Text
            LoadAptICAOsFromFile()
        Else
            If AreaNameContainedInAreasDropDownList_Chk(c_sCurrentAreaName) = False Then
                'The current area name is not present in the new dropdownlist values (ETOPS area names), i.e. no longer exists on the remote database.
                'Therefore reload names to dropdownlist and select current list from file:
                c_sCurrentAreaName = ddlEROPSArea.Text
                ReloadAreas()
            Else
                'Set the current area name to this as default at this point - then load data:
                ddlEROPSArea.SelectedValue = c_sCurrentAreaName
                ClearInfo()
                ClrOutdatedInfoMsgs()
                LoadDataAsAppropriate()
            End If
        End If

        '4. Check the CB user account for company setting admin rights (first async call):
        If c_sWebConnStatus <> WebConnectionStatus.Offline Then
            ' Admin rights are checked only if the status is still something other than Offline
            ' after the binding and load steps above.
            asyncGetCBUser()
        End If
    End Sub
#End Region

#Region "Get EROPS Area Airport ICAOs:"

    ''' <summary>
    ''' With no list argument, the area's ICAOs are first fetched for the dropdown text. A list
    ''' longer than 3 characters, which means at least one 4-letter code, starts the codes-and-names
    ''' call directly, and any shorter list clears the grid and disables the save and refresh
    ''' controls. Example: "EGLL&gt;KJFK" loads two airports, while "" triggers the fetch.
    ''' </summary>
    Public Sub asyncLoadEROPSAreaApts(Optional ByVal boSetFirstRowAsCurrent As Boolean = False,
                                      Optional ByVal sEROPSAreaAptICAOsDelimited As String = "")

        'Call sub with parameters either for:
        ' 1. Retrieval from db of EROPS area airport/alternate ICAOs to be used in loading those airports:
        If sEROPSAreaAptICAOsDelimited = "" Then
            'Step 1 of asynch call process:
            asyncGetEROPSAreaAptICAOsFromDB(ddlEROPSArea.Text)
        Else
            If Len(sEROPSAreaAptICAOsDelimited) > 3 Then
                ' 2. Actual asynchcall to load area airports and other details, which will handover to it's callback that will display the data for rendering by other sub rtns - completing this multithreading (backgroundwoker thread based short lived but complex processing job) chain for loading apts / alts details for the selected area name.
                asyncLoadAreaAptsCodesAndNames(sEROPSAreaAptICAOsDelimited, True)
            Else
                'Error - no airports found for ETOPS area
                If c_dsEROPSAreaApts IsNot Nothing Then
                    c_dsEROPSAreaApts.Clear()
                End If

                dgrApts.UseWaitCursor = False
                lblLoadingData.Visible = False
                DisplayInfoLabel(c_sNoAreaAptsFoundMsg)
                System.Windows.Forms.Application.DoEvents()

                NoApts_DisableCtrls()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Uses the same echo-then-async pattern as the names call, but here any exception is treated
    ''' as a lost connection and exits the application.
    ''' </summary>
    Public Sub asyncGetEROPSAreaAptICAOsFromDB(sTheArea As String)
        DisplayInfoLabel("Loading ETOPS area airport ICAO codes from database - please wait...")
        Using oWS As IEROPSAltsSpecifierService = WebServiceFactoryFacade.GetEROPSAltsSpecifierService()
            Try
                Dim cmt As String = oWS.TestConnect("test")
                If cmt = "test" Then
                    AddHandler oWS.Client.GetEROPSAreaAptICAOsFromDBCompleted,
                        New EventHandler(Of SelnoTix.Foundation.ASWebServices.EROPSAltsSpecifierServiceReference.GetEROPSAreaAptICAOsFromDBCompletedEventArgs)(AddressOf Me.oWS_GetEROPSAreaAptICAOsFromDBCompleted)
                    oWS.GetEROPSAreaAptICAOsFromDBAsync(sTheArea, c_User)
                End If
            Catch ex As Exception
                Main.MsgConnectionViaInternetLost()
                Application.Exit()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' The returned string is handled like the file list: more than 3 characters goes on to the
    ''' codes-and-names call, and anything shorter means the area has no airports, so the grid is
    ''' cleared.
    ''' </summary>
    Public Sub oWS_GetEROPSAreaAptICAOsFromDBCompleted(ByVal sender As Object, ByVal e As GetEROPSAreaAptICAOsFromDBCompletedEventArgs)
        Main.CheckForWSUserCredentialsRejectionInfo_Str(e.Result)

        Dim sAptICAOsDelimited As String = e.Result
        If Len(sAptICAOsDelimited) > 3 Then
            asyncLoadAreaAptsCodesAndNames(sAptICAOsDelimited, True)
        Else
            'Error - no airports found for ETOPS area
            If c_dsEROPSAreaApts IsNot Nothing Then
                c_dsEROPSAreaApts.Clear()
            End If

            dgrApts.UseWaitCursor = False
            lblLoadingData.Visible = False
            DisplayInfoLabel(c_sNoAreaAptsFoundMsg)
            System.Windows.Forms.Application.DoEvents()

            NoApts_DisableCtrls()
        End If
    End Sub

#End Region

#Region "Get EROPS Area Airport Codes and Names:"

    ''' <summary>
    ''' Guarded by the same length test, so a caller with a short list gets no load and no message.
    ''' The flag this form passes as True is forwarded to the service unchanged.
    ''' </summary>
    Public Sub asyncLoadAreaAptsCodesAndNames(sEROPSAreaAptICAOsDelimited As String, Optional ByVal boForm_SpecifyApts As Boolean = False)
        If Len(sEROPSAreaAptICAOsDelimited) > 3 Then
            DisplayInfoLabel("Loading area airports from database - please wait...")

            Using oWS As IEROPSAltsSpecifierService = WebServiceFactoryFacade.GetEROPSAltsSpecifierService()
                Try
                    Dim cmt As String = oWS.TestConnect("test")
                    If cmt = "test" Then
                        AddHandler oWS.Client.LoadAreaAptsCodesAndNamesCompleted,
                            New EventHandler(Of SelnoTix.Foundation.ASWebServices.EROPSAltsSpecifierServiceReference.LoadAreaAptsCodesAndNamesCompletedEventArgs)(AddressOf Me.oWS_LoadAreaAptsCodesAndNamesCompleted)
                        oWS.LoadAreaAptsCodesAndNamesAsync(sEROPSAreaAptICAOsDelimited, boForm_SpecifyApts, c_User)
                    End If
                Catch ex As Exception
                    Main.MsgConnectionViaInternetLost()
                    Application.Exit()
                End Try
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Handles four outcomes. A null result shows an error and binds an empty table so the grid
    ''' keeps its columns, and a dataset with no tables does the same with the info message. An
    ''' empty table is cleared. Otherwise the table is bound, the user's sort restored, WX and
    ''' NOTAMs requested and the save controls enabled. The three empty outcomes leave Apply, OK,
    ''' Select All and Refresh disabled.
    ''' </summary>
    Public Sub oWS_LoadAreaAptsCodesAndNamesCompleted(ByVal sender As Object, ByVal e As LoadAreaAptsCodesAndNamesCompletedEventArgs)
        Main.CheckForWSUserCredentialsRejectionInfo_DS(e.Result)
        c_dsEROPSAreaApts = e.Result

        If c_dsEROPSAreaApts Is Nothing Then
            DisplayErrorLabel("Failed to load airports for area.")

            dgrApts.UseWaitCursor = False
            lblLoadingData.Visible = False
            System.Windows.Forms.Application.DoEvents()

            Initiate_c_dsEROPSAreaApts(True)
            dgrApts.DataSource = c_dsEROPSAreaApts.Tables(0)
            ModifyLayoutOfDataGridView()

            NoApts_DisableCtrls()

        ElseIf c_dsEROPSAreaApts.Tables.Count = 0 Then
            dgrApts.UseWaitCursor = False
            lblLoadingData.Visible = False
            DisplayInfoLabel(c_sNoAreaAptsFoundMsg)
            System.Windows.Forms.Application.DoEvents()

            Initiate_c_dsEROPSAreaApts(True)
            dgrApts.DataSource = c_dsEROPSAreaApts.Tables(0)
            ModifyLayoutOfDataGridView()

            NoApts_DisableCtrls()
        ElseIf c_dsEROPSAreaApts.Tables(0).Rows.Count = 0 Then
            'Error - no airports found for ETOPS area
            If c_dsEROPSAreaApts IsNot Nothing Then
                c_dsEROPSAreaApts.Clear()
            End If

            dgrApts.UseWaitCursor = False
            lblLoadingData.Visible = False
            DisplayInfoLabel(c_sNoAreaAptsFoundMsg)
            System.Windows.Forms.Application.DoEvents()

            NoApts_DisableCtrls()
        Else
            'Assign datasource to the datagridview:
            DisplayInfoLabel("Airports for area were loaded.")

            dgrApts.DataSource = c_dsEROPSAreaApts.Tables(0)

            ' Sorting again after binding keeps the column the user last sorted on, or sorts by
            ' ICAO ascending when there is none.
            UpdateSortClmn()
            ModifyLayoutOfDataGridView()

            ' WX and NOTAMs take their ICAOs from the grid, so they must be requested after the
            ' DataSource is assigned.
            RefreshWXAndNOTAMs()

            dgrApts.UseWaitCursor = False
            lblLoadingData.Visible = False
            System.Windows.Forms.Application.DoEvents()

            '...and set current airport ICAO:
            If c_sCurrentAptICAO = "" Then
                If Not dgrApts.CurrentCell Is Nothing Then
                    c_sCurrentAptICAO = dgrApts.CurrentRow.Cells("ICAO").Value
                End If
            End If

            NoApts_DisableCtrls(True)
        End If
    End Sub

#End Region

#End Region

#Region "Get Airport Specific Information:"

#Region "Validate, Find and Associate an Additional Entered Airport to the List"

#Region "btnAddApt_ActionOf =1 of  2"
    ''' <summary>
    ''' Sends the uppercase 3- or 4-character code to the lookup service; the reply arrives in
    ''' oWS_AptCodeValidationAndLookupCompleted_btnAddApt_ActionOf. Any exception exits the
    ''' application.
    ''' </summary>
    Public Sub asyncAptCodeValidationAndLookup_btnAddApt_ActionOf(sAptICAOorIATA As String)
        DisplayInfoLabel("Validating airport code - please wait...")
        Using oWS As IEROPSAltsSpecifierService = WebServiceFactoryFacade.GetEROPSAltsSpecifierService()
            Try
                Dim cmt As String = oWS.TestConnect("test")
                If cmt = "test" Then
                    AddHandler oWS.Client.AptCodeValidationAndLookupCompleted,
                        New EventHandler(Of SelnoTix.Foundation.ASWebServices.EROPSAltsSpecifierServiceReference.AptCodeValidationAndLookupCompletedEventArgs)(AddressOf Me.oWS_AptCodeValidationAndLookupCompleted_btnAddApt_ActionOf)
                    oWS.AptCodeValidationAndLookupAsync(sAptICAOorIATA, c_User)
                End If
            Catch ex As Exception
                Main.MsgConnectionViaInternetLost()
                Application.Exit()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' The number of rows in the reply encodes the outcome. One row means the code was not
    ''' recognized, and its first cell names the code type. Two rows mean success: row 0 holds IATA,
    ''' ICAO, Name and AptHeading, and the first cell of row 1 names the type entered. Any other
    ''' shape, a null result or a missing table shows the generic validation failure and refocuses
    ''' the textbox.
    ''' </summary>
    Public Sub oWS_AptCodeValidationAndLookupCompleted_btnAddApt_ActionOf(ByVal sender As Object, ByVal e As AptCodeValidationAndLookupCompletedEventArgs)
        Main.CheckForWSUserCredentialsRejectionInfo_DS(e.Result)
        Dim dsTheAptCodeFound As DataSet = e.Result

        ' A grid that has never been loaded gets an empty online-shaped table, so the new row has
        ' columns to go into.
        If c_dsEROPSAreaApts Is Nothing Then
            Initiate_c_dsEROPSAreaApts(True)
            dgrApts.DataSource = c_dsEROPSAreaApts.Tables(0)
            ModifyLayoutOfDataGridView()
        End If

        DisplayInfoLabel("")

        If dsTheAptCodeFound Is Nothing Then
            Main.MsgWSValidationOfCodeForAptToAddFailed()
            FocusAndSelect(txtNewAptIATAorICAO)
        Else
            If dsTheAptCodeFound.Tables.Count > 0 Then
                Dim dtValidationResult As DataTable = dsTheAptCodeFound.Tables(0)

                If dtValidationResult.Rows IsNot Nothing Then
                    Dim rowCount As Integer = dtValidationResult.Rows.Count

                    Select Case rowCount
                        Case 1
                            Dim sTheUnrecognizedCode As String = dtValidationResult.Rows(0).Item(0).ToString()
                            Select Case sTheUnrecognizedCode
                                Case "ICAO code"
                                    Main.MsgWSUnrecognizedICAOCode()
                                Case "IATA code"
                                    Main.MsgWSUnrecognizedIATACode()
                                Case Else
                                    Main.MsgWSValidationOfCodeForAptToAddFailed()
                            End Select
                            FocusAndSelect(txtNewAptIATAorICAO)

                        Case 2
                            Dim sAptIATA As String = ""
                            Dim sAptICAO As String = ""

                            ' The type entered decides both the duplicate-check column and the
                            ' sort column: an ICAO entry is checked against ICAO and sorted by
                            ' ICAO, and an IATA entry against IATA and sorted by IATA.
                            Select Case dtValidationResult.Rows(1).Item(0).ToString()
                                Case "ICAO code"
                                    sAptICAO = dtValidationResult.Rows(0).Item("ICAO")
                                    c_sAptEdit_MatchingIATA_forValidAptFieldEntry = dtValidationResult.Rows(0).Item("IATA")
                                    c_sAptEdit_MatchingName_forValidAptFieldEntry = dtValidationResult.Rows(0).Item("Name")

                                    ' A duplicate only refocuses the textbox; a new airport is
                                    ' added with its Usable box unticked.
                                    If AptAlreadyPartOfArea_Chk(sAptICAO) = False Then
                                        AddDataRow(False, c_sAptEdit_MatchingIATA_forValidAptFieldEntry, sAptICAO, c_sAptEdit_MatchingName_forValidAptFieldEntry, dtValidationResult.Rows(0).Item("AptHeading"))
                                        UpdateCurrentAptICAO(sAptICAO) 'this will auto populate / update the GUI and the WX & NOTAMs each as appropriate
                                        txtNewAptIATAorICAO.Text = ""
                                        UpdateSortClmn("ICAO")
                                        SetCurrentCell(c_sCurrentAptICAO, dgrApts.Columns("ICAO").Index)
                                        ' The new airport has no WX or NOTAMs loaded yet, so both
                                        ' panes are cleared and show the changed-airports message
                                        ' that asks for a reload.
                                        ClearWXNOTAMsInfo(c_sAreaAptsChangedMsg)

                                        NoApts_DisableCtrls(True)
                                    Else
                                        FocusAndSelect(txtNewAptIATAorICAO)
                                    End If

                                Case "IATA code"
                                    sAptIATA = dtValidationResult.Rows(0).Item("IATA")
                                    c_sAptEdit_MatchingICAO_forValidAptFieldEntry = dtValidationResult.Rows(0).Item("ICAO")
                                    c_sAptEdit_MatchingName_forValidAptFieldEntry = dtValidationResult.Rows(0).Item("Name")

                                    If AptAlreadyPartOfArea_Chk(sAptIATA) = False Then
                                        AddDataRow(False, sAptIATA, c_sAptEdit_MatchingICAO_forValidAptFieldEntry, c_sAptEdit_MatchingName_forValidAptFieldEntry, dtValidationResult.Rows(0).Item("AptHeading"))
                                        UpdateCurrentAptICAO(c_sAptEdit_MatchingICAO_forValidAptFieldEntry) 'this will auto populate / update the GUI and the WX & NOTAMs each as appropriate
                                        txtNewAptIATAorICAO.Text = ""
                                        UpdateSortClmn("IATA")
                                        SetCurrentCell(c_sCurrentAptICAO, dgrApts.Columns("IATA").Index)
                                        ClearWXNOTAMsInfo(c_sAreaAptsChangedMsg)

                                        NoApts_DisableCtrls(True)
                                    Else
                                        FocusAndSelect(txtNewAptIATAorICAO)
                                    End If
                            End Select

                        Case Else
                            Main.MsgWSValidationOfCodeForAptToAddFailed()
                            FocusAndSelect(txtNewAptIATAorICAO)
                    End Select
                Else
                    Main.MsgWSValidationOfCodeForAptToAddFailed()
                    FocusAndSelect(txtNewAptIATAorICAO)
                End If
            Else
                Main.MsgWSValidationOfCodeForAptToAddFailed()
                FocusAndSelect(txtNewAptIATAorICAO)
            End If
        End If
    End Sub


#End Region

#End Region

#End Region

#Region "Obtain CB User Details to Set UI Management Control Accessibility"
    ''' <summary>
    ''' Runs synchronously and enables Manage Areas straight from the returned admin flag. Any
    ''' exception shows the lost-connection message and exits the application.
    ''' </summary>
    Public Sub asyncGetCBUser()
        'This is a synchronous call on a queued running (singleton pattern) async 'thread' instance:
        Dim cbUser As SelnoTix.Foundation.ASWebServices.CrewBriefingUserServiceReference.CBUser
        Try
            cbUser = WebServiceFactoryFacade.GetCrewBriefingUserService.GetCBUser(c_UserName, c_sPW)
            btnManageAreas.Enabled = cbUser.CompanySettingsAdminRights
        Catch ex As Exception
            Main.MsgConnectionViaInternetLost()
            Application.Exit()
        End Try
    End Sub

#End Region

#Region "Get Airport Specific Information:"

#Region "Get WX for All Apts in Area"


    ''' <summary>
    ''' Called with the ICAO set built from the grid; an empty set sends no request. The reply goes
    ''' to oWS_LoadWXForAllAptICAOsInAnAreaCompleted.
    ''' </summary>
    Public Sub asyncLoadWXForAllAptICAOsInAnArea(dsAllAptICAOsOfCurrentArea As DataSet)
        If dsAllAptICAOsOfCurrentArea.Tables(0).Rows.Count > 0 Then
            DisplayInfoLabel("Loading WX from database - please wait...")
            Using oWS As IWXDataService = WebServiceFactoryFacade.GetWXDataService()
                Try
                    Dim cmt As String = oWS.TestConnect("test")
                    If cmt = "test" Then
                        AddHandler oWS.Client.LoadWXForAllAptICAOsInAnAreaCompleted,
                            New EventHandler(Of SelnoTix.Foundation.ASWebServices.WXDataServiceReference.LoadWXForAllAptICAOsInAnAreaCompletedEventArgs)(AddressOf Me.oWS_LoadWXForAllAptICAOsInAnAreaCompleted)
                        oWS.LoadWXForAllAptICAOsInAnAreaAsync(dsAllAptICAOsOfCurrentArea, c_User)
                    End If
                Catch ex As Exception
                    Main.MsgConnectionViaInternetLost()
                    Application.Exit()
                End Try
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the WX pane. For each returned row it appends the airport heading taken from the
    ''' grid's table, two line breaks and the WX text, and bolds each heading as it goes. The offset
    ''' passes through ApplyAptHeadingStyle, so each heading is searched for after the previous one
    ''' rather than at an earlier occurrence in the body text. Example: if the first heading ends at
    ''' offset 48, the second search starts at 48.
    ''' </summary>
    Public Sub oWS_LoadWXForAllAptICAOsInAnAreaCompleted(ByVal sender As Object, ByVal e As SelnoTix.Foundation.ASWebServices.WXDataServiceReference.LoadWXForAllAptICAOsInAnAreaCompletedEventArgs)
        Main.CheckForWSUserCredentialsRejectionInfo_DS(e.Result)

        Dim dt As DataTable = e.Result.Tables(0)
        DisplayInfoLabel("")
        c_iStartNewHdgSearchAt = 0

        'Set wx text
        txtWXSearchHeading.Clear()
        rtxWXBody.Clear()

        ' The timestamp is written again at completion, replacing the one set when the request was
        ' sent.
        txtWXSearchHeading.Text = "(WX search performed " & Format(DateTime.UtcNow, "yyyy-MM-dd HH:mm:ss") & " UTC. Searched for METAR, TAF and LONG TAF.) "
        With rtxWXBody
            For Each dr As DataRow In dt.Rows
                Dim sAptICAO As String = dr.Item("sAptICAO")
                Dim sAllWXForAnApt As String = dr("sAllWXForAnApt")
                ' A row whose ICAO is missing from the grid's table, or appears there more than
                ' once, gets the placeholder heading text.
                Dim sTheAptHeading As String = GetAptHeading_FromDataGridViewDataSource(sAptICAO)

                .AppendText(sTheAptHeading)
                .AppendText(vbCrLf)
                .AppendText(vbCrLf)

                c_iStartNewHdgSearchAt = ApplyAptHeadingStyle(rtxWXBody, sTheAptHeading, c_iStartNewHdgSearchAt)
                .AppendText(sAllWXForAnApt)
                .AppendText(vbCrLf)
            Next
        End With
        c_iStartNewHdgSearchAt = 0

        ' Every non-bold occurrence of this literal in the WX text is shown in bold red.
        Dim sTheInstructionsLine As String = "FG"
        BoldRedText(rtxWXBody, sTheInstructionsLine)
        ' Scrolling happens after styling because ScrollToAptHeadingText accepts only bold
        ' matches.
        ScrollToAptHdg(InfoType.WX)

        ' Turning Enabled off and on again restarts Timer1's countdown, so expiry is measured from
        ' the latest load.
        With Timer1
            .Enabled = False
            .Enabled = True
        End With
    End Sub
#End Region

#Region "Get NOTAMs for an All Apts in Area"
    ''' <summary>
    ''' Works like the WX request but goes through the ETOPS alternates service; an empty ICAO set
    ''' sends no request.
    ''' </summary>
    Public Sub asyncLoadNOTAMsForAllAptICAOsInAnArea(dsAllAptICAOsOfCurrentArea As DataSet)
        If dsAllAptICAOsOfCurrentArea.Tables(0).Rows.Count > 0 Then
            DisplayInfoLabel("Loading NOTAMs from database - please wait...")
            Using oWS As IEROPSAltsSpecifierService = WebServiceFactoryFacade.GetEROPSAltsSpecifierService()
                Try
                    Dim cmt As String = oWS.TestConnect("test")
                    If cmt = "test" Then
                        AddHandler oWS.Client.LoadNOTAMsForAllAptICAOsInAnAreaCompleted,
                            New EventHandler(Of SelnoTix.Foundation.ASWebServices.EROPSAltsSpecifierServiceReference.LoadNOTAMsForAllAptICAOsInAnAreaCompletedEventArgs)(AddressOf Me.oWS_LoadNOTAMsForAllAptICAOsInAnAreaCompleted)
                        oWS.LoadNOTAMsForAllAptICAOsInAnAreaAsync(dsAllAptICAOsOfCurrentArea, c_User)
                    End If
                Catch ex As Exception
                    Main.MsgConnectionViaInternetLost()
                    Application.Exit()
                End Try
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the WX callback for NOTAMs but has no red highlighting step; the heading offset and
    ''' the timer restart work the same way.
    ''' </summary>
    Public Sub oWS_LoadNOTAMsForAllAptICAOsInAnAreaCompleted(ByVal sender As Object, ByVal e As LoadNOTAMsForAllAptICAOsInAnAreaCompletedEventArgs)
        Main.CheckForWSUserCredentialsRejectionInfo_DS(e.Result)
        Dim dt As DataTable = e.Result.Tables(0)

        DisplayInfoLabel("")
        c_iStartNewHdgSearchAt = 0

        '2. Set NOTAMs text
        txtNOTAMsSearchHeading.Clear()
        rtxNOTAMsBody.Clear()

        txtNOTAMsSearchHeading.Text = "(NOTAMs search performed " & Format(DateTime.UtcNow, "yyyy-MM-dd HH:mm:ss") & " UTC. Searched for any apt ICAO NOTAMs.) "
        With rtxNOTAMsBody
            For Each dr As DataRow In dt.Rows
                Dim sAptICAO As String = dr.Item("sAptICAO")
                Dim sAllNOTAMsForAnApt As String = dr("sAllNOTAMsForAnApt")
                Dim sTheAptHeading As String = GetAptHeading_FromDataGridViewDataSource(sAptICAO)

                .AppendText(sTheAptHeading)
                .AppendText(vbCrLf)
                .AppendText(vbCrLf)

                c_iStartNewHdgSearchAt = ApplyAptHeadingStyle(rtxNOTAMsBody, sTheAptHeading, c_iStartNewHdgSearchAt)
                .AppendText(sAllNOTAMsForAnApt)
                .AppendText(vbCrLf)
            Next
        End With
        c_iStartNewHdgSearchAt = 0

        ScrollToAptHdg(InfoType.NOTAMs)

        With Timer1
            .Enabled = False
            .Enabled = True
        End With
    End Sub

#End Region

#Region "Refresh WX and NOTAMS Button"
    ''' <summary>
    ''' Reloads both panes for the airports now in the grid, ad hoc ones included.
    ''' </summary>
    Private Sub btnRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefresh.Click
        DisplayInfoLabel("")
        RefreshWXAndNOTAMs()
    End Sub
#End Region

#End Region

#Region "Save Changes to Specified Current List of EROPS Alternates"

#Region "Cancel, Apply and OK Buttons - User Initiated Actions"
    ''' <summary>
    ''' Closes without writing the list file.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Writes the ticked airports and keeps the form open; on failure the write path has already
    ''' shown the reason.
    ''' </summary>
    Private Sub btnApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnApply.Click
        If WriteFileAttempt() Then
            DisplayInfoLabel("Specified usable ETOPS alternates were saved to current list file")
        End If
    End Sub

    ''' <summary>
    ''' The dialog closes with OK only after a successful write, so a failed or empty save keeps the
    ''' user's ticks on screen.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If WriteFileAttempt() Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

#End Region

#Region "Select All / Unselect All Button Click Action - Toggle Functionality"
    ''' <summary>
    ''' The button text decides the direction: "Select All" ticks every row, and any other text
    ''' unticks them all. The toggle runs even when no table exists, so the text can flip without
    ''' any row changing.
    ''' </summary>
    Private Sub btnSelectAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelectAll.Click
        DisplayInfoLabel("")
        Dim bTickValues As Boolean = False

        If Not c_dsEROPSAreaApts Is Nothing Then
            If btnSelectAll.Text = c_sSelectAllBtnTxt Then
                bTickValues = True
            Else
                bTickValues = False
            End If

            With c_dsEROPSAreaApts.Tables(0)
                If .Rows.Count > 0 Then
                    Dim iRowCount As Integer = .Rows.Count - 1
                    Dim n As Integer

                    For n = 0 To iRowCount
                        .Rows(n)("Usable") = bTickValues
                    Next
                End If
            End With
        End If

        ToggleCmdControl_UpdateTextAndTooltip(btnSelectAll, ToolTip1,
                                              c_sSelectAllBtnTxt, c_sDeSelectAllBtnTxt,
                                              c_sSelectAllTooltipTxt, c_sDeSelectAllTooltipTxt)
    End Sub
#End Region

#Region "Manage Areas Button Click Action"
    ''' <summary>
    ''' Opens the area manager; ShowAptAreasManagerDialog decides from its result whether to reload.
    ''' </summary>
    Private Sub btnManageAreas_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnManageAreas.Click
        ShowAptAreasManagerDialog()
    End Sub
#End Region

#End Region

#Region "Reload Area and Apt Lists Button Click Actions"

#Region "Reload the Area Names"
    Private Sub btnReloadAreas_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReloadAreas.Click
        DisplayInfoLabel("")
        ReloadAreas()
    End Sub

    ''' <summary>
    ''' Setting the flag to True before the names reload means rebinding the dropdown in the
    ''' callback starts no airport load until the callback decides what to load. Existing rows are
    ''' cleared at once so stale airports are not shown while the reload runs.
    ''' </summary>
    Public Sub ReloadAreas()
        'Repeat data load process:
        ' 1. Load ETOPS areas:
        c_boInitialLoadOfAreaNames = True
        If c_dsEROPSAreaApts IsNot Nothing Then
            c_dsEROPSAreaApts.Clear()
        End If

        dgrApts.UseWaitCursor = True
        lblLoadingData.Visible = True
        System.Windows.Forms.Application.DoEvents()
        asyncGetEROPSAreaNamesFromDB()

        ' 2. On completion of load area names step (oWS_GetEROPSAreaNamesFromDBCompleted), set the UI mode back to fully online.
    End Sub


#End Region

#Region "Reload Button Click Action and other btnAddApt_ActionOf Triggers"
    Private Sub btnAddApt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddApt.Click
        DisplayInfoLabel("")
        btnAddApt_ActionOf()
    End Sub

    ''' <summary>
    ''' Offline, any entry that is not 4 characters (or empty) is rejected before the character
    ''' check. A True result from Main.CheckForInvalidAptCodeChars is the accepting path: online the
    ''' code goes to the lookup service, and offline it is added directly as an ICAO row. On False
    ''' the message depends on the length: 3 for invalid IATA characters, 4 for invalid ICAO
    ''' characters, and any other length for the generic message.
    ''' </summary>
    Public Sub btnAddApt_ActionOf()
        Dim sValue As String = UCase(txtNewAptIATAorICAO.Text)

        ' 1. Validate that there is a valid IATA or ICAO code entered:
        If c_sWebConnStatus = WebConnectionStatus.Offline Then
            If Len(sValue) <> 4 And Len(sValue) <> 0 Then
                MessageBox.Show("Please enter a valid 4 character ICAO code.",
                                "Invalid ICAO Code Specified for Airport To Add", MessageBoxButtons.OK, MessageBoxIcon.Information)
                FocusAndSelect(txtNewAptIATAorICAO)

                Exit Sub
            End If
        End If

        If sValue <> "" Then
            If Main.CheckForInvalidAptCodeChars(sValue) Then
                'Validate it matches an airport - use a call to a  web service for this:
                If c_sWebConnStatus = WebConnectionStatus.Online Then
                    asyncAptCodeValidationAndLookup_btnAddApt_ActionOf(sValue)
                Else
                    AddDataRow_OfflineMode(sValue)
                End If
            Else
                Select Case Len(sValue)
                    Case 3
                        MessageBox.Show(My.Resources.Resources.ADD_AIRPORT_INVALID_IATA_CODE_CHARS, My.Resources.Resources.ADD_AIRPORT_INVALID_IATA_CODE_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        With txtNewAptIATAorICAO
                            .Focus()
                            .SelectAll()
                        End With
                    Case 4
                        MessageBox.Show(My.Resources.Resources.ADD_AIRPORT_INVALID_ICAO_CODE_CHARS, My.Resources.Resources.ADD_AIRPORT_INVALID_ICAO_CODE_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        With txtNewAptIATAorICAO
                            .Focus()
                            .SelectAll()
                        End With
                    Case Else
                        MessageBox.Show("Please enter a valid 3 character IATA code or 4 character ICAO code.",
                                        "Invalid IATA or ICAO Code Specified for Airport To Add", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        With txtNewAptIATAorICAO
                            .Focus()
                            .SelectAll()
                        End With
                End Select

                FocusAndSelect(txtNewAptIATAorICAO)
            End If
        Else
            ' The empty-input message names the button without its access-key "&" and asks for an
            ' ICAO code only when offline.
            If c_sWebConnStatus = WebConnectionStatus.Online Then
                MessageBox.Show("Please enter IATA or ICAO code for the airport to add before pressing Enter or using the '" & Replace(btnAddApt.Text, "&", "") & "' button.",
                                "No IATA or ICAO Code Specified for Airport To Add", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                MessageBox.Show("Please enter ICAO code for the airport to add before pressing Enter or using the '" & Replace(btnAddApt.Text, "&", "") & "' button.",
                                "No ICAO Code Specified for Airport To Add", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

            FocusAndSelect(txtNewAptIATAorICAO)
        End If
    End Sub

    ' Default button click on enter:
    Private Sub btnDefault_Click(sender As Object, e As EventArgs) Handles btnDefault.Click
        ' The zero-width default button adds an airport only while the code textbox has focus, so
        ' Enter elsewhere does nothing here.
        If txtNewAptIATAorICAO.Focused Then
            btnAddApt_ActionOf()
        End If
    End Sub

#End Region

#End Region

#Region "Reload Apts Button Click Action"
    ''' <summary>
    ''' Reloads whatever the dropdown selects, with the online or file-only loader to match the
    ''' current status.
    ''' </summary>
    Private Sub btnReloadApts_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReloadApts.Click
        DisplayInfoLabel("")

        'Repeat data load process:
        ' 3. Load (initially first in selection order) EROPS area's airports and the specified list of EROPS alternates, but also any ad hoc specified airports:
        If c_sWebConnStatus = WebConnectionStatus.Online Then
            LoadDataAsAppropriate()
        Else
            LoadDataAsAppropriate_OfflineMode()
        End If
    End Sub

    ''' <summary>
    ''' Dropdown position 0 is treated as the current list from file, position 1 as no list, and any
    ''' later position as a named area fetched from the web service. Position 1 clears the grid and
    ''' both panes and disables the save controls. The other positions clear the grid, show the
    ''' loading label and start their load.
    ''' </summary>
    Public Sub LoadDataAsAppropriate()
        Select Case ddlEROPSArea.SelectedIndex
            Case 0
                dgrApts.UseWaitCursor = True
                If c_dsEROPSAreaApts IsNot Nothing Then
                    c_dsEROPSAreaApts.Clear()
                End If
                lblLoadingData.Visible = True
                System.Windows.Forms.Application.DoEvents()

                'First load all unique ICAOs for either:
                'a) The current EROPSAlt.txt masterfile:
                c_sCurrentAreaName = "[ Current list (from file) ]"
                LoadAptICAOsFromFile()
            Case 1
                If c_dsEROPSAreaApts IsNot Nothing Then
                    c_dsEROPSAreaApts.Clear()
                End If
                txtWXSearchHeading.Clear()
                rtxWXBody.Clear()
                txtNOTAMsSearchHeading.Clear()
                rtxNOTAMsBody.Clear()

                lblLoadingData.Visible = False
                If c_sCurrentAptICAO = "" Then
                    If Not dgrApts.CurrentCell Is Nothing Then
                        c_sCurrentAptICAO = dgrApts.CurrentRow.Cells("ICAO").Value
                    End If
                End If

                NoApts_DisableCtrls(False)
                c_sCurrentAreaName = "[ None ]"
            Case Else
                If ddlEROPSArea.Text <> "" Then
                    dgrApts.UseWaitCursor = True
                    If c_dsEROPSAreaApts IsNot Nothing Then
                        c_dsEROPSAreaApts.Clear()
                    End If
                    lblLoadingData.Visible = True
                    System.Windows.Forms.Application.DoEvents()

                    c_sCurrentAreaName = ddlEROPSArea.Text

                    'Second load all unique ICAOs for the selected area.
                    asyncLoadEROPSAreaApts()
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Builds a new ICAO-only table on every call. Position 0 fills it from the file and enables
    ''' the save controls only when the file produced rows. Position 1 leaves the new table empty,
    ''' disables the controls and clears the current airport.
    ''' </summary>
    Public Sub LoadDataAsAppropriate_OfflineMode()
        Dim boLoadCurrentListFromFileFirstOption As Boolean = True
        Dim boAddDataRow_OfflineMode As Boolean = True
        Initiate_c_dsEROPSAreaApts(boLoadCurrentListFromFileFirstOption, boAddDataRow_OfflineMode)

        Select Case ddlEROPSArea.SelectedIndex
            Case 0
                LoadAptICAOsFromFile(True)
                c_sCurrentAreaName = "[ Current list (from file) ]"
                If c_sCurrentAptICAO = "" Then
                    If Not dgrApts.CurrentCell Is Nothing Then
                        c_sCurrentAptICAO = dgrApts.CurrentRow.Cells("ICAO").Value
                    End If
                End If

                If c_dsEROPSAreaApts.Tables(0).Rows.Count > 0 Then
                    NoApts_DisableCtrls(True)
                Else
                    NoApts_DisableCtrls()
                End If

            Case 1
                NoApts_DisableCtrls()
                c_sCurrentAreaName = "[ None ]"
                c_sCurrentAptICAO = ""
        End Select
    End Sub

#End Region

#Region "Get Apt ICAOs from File"
    ''' <summary>
    ''' Online, the file list goes to asyncLoadEROPSAreaApts so names and headings come from the web
    ''' service; offline, each code becomes an unticked ICAO-only row. A list of 3 characters or
    ''' fewer, or any exception, moves the dropdown to position 1 and shows the file path in the
    ''' error label.
    ''' </summary>
    Public Sub LoadAptICAOsFromFile(Optional ByVal boOfflineMode As Boolean = False)
        Dim sTheFileLocation As String = "[ unknown file location ]"
        Dim sICAOsDelimited As String
        Try
            sICAOsDelimited = GetICAOsFromFile()

            If Len(sICAOsDelimited) > 3 Then
                If boOfflineMode = False Then
                    'Get the first list of EROPS alternates before doing an async call for airport names:
                    asyncLoadEROPSAreaApts(, sICAOsDelimited)
                Else
                    'Initiate a new data table to collect all found airports for the current EROPS alternates list:
                    Dim boLoadCurrentListFromFileFirstOption As Boolean = True
                    Dim boAddDataRow_OfflineMode As Boolean = True
                    Initiate_c_dsEROPSAreaApts(boLoadCurrentListFromFileFirstOption, boAddDataRow_OfflineMode)

                    Dim lstAptICAOs As New ArrayList
                    ' GetICAOsFromFile joins the codes with ">", so splitting on it gives back one
                    ' code per row.
                    lstAptICAOs.AddRange(Split(sICAOsDelimited, ">"))

                    For Each sAptICAO As String In lstAptICAOs
                        'Store the apt in the tbl:
                        AddDataRow(False, sAptICAO, , , , True)
                    Next

                    'Assign datasource to the datagridview:
                    dgrApts.DataSource = c_dsEROPSAreaApts.Tables(0)
                    ModifyLayoutOfDataGridView(boAddDataRow_OfflineMode)

                    'Enable Reload Apts and Select All buttons, because we have a current list:
                    btnReloadApts.Enabled = True
                    btnSelectAll.Enabled = True

                    'And set current airport ICAO in the offline mode strategy:
                    If c_sCurrentAptICAO = "" Then
                        If Not dgrApts.CurrentCell Is Nothing Then
                            c_sCurrentAptICAO = dgrApts.CurrentRow.Cells("ICAO").Value
                        End If
                    End If
                End If
            Else
                lblLoadingData.Visible = False
                dgrApts.UseWaitCursor = False

                ' The dropdown is moved to position 1 before the error is shown, because the
                ' SelectedIndexChanged handler this raises clears the message label.
                ddlEROPSArea.SelectedIndex = 1
                Try
                    ' The path lookup is guarded on its own so the error message can still be
                    ' shown, using the placeholder location.
                    sTheFileLocation = GetCurrentListFileInfo.FullName
                Catch ex As Exception
                End Try
                DisplayErrorLabel("Could not load current list of EROPS alternates from file:" & vbCrLf _
                                  & "'" & sTheFileLocation & "'.")

                NoApts_DisableCtrls()
            End If
        Catch ex As Exception
            lblLoadingData.Visible = False
            dgrApts.UseWaitCursor = False

            ddlEROPSArea.SelectedIndex = 1
            Try
                sTheFileLocation = GetCurrentListFileInfo.FullName
            Catch exInner As Exception
            End Try
            DisplayErrorLabel("Could not load current list of ETOPS alternates from file:" & vbCrLf _
                      & "'" & sTheFileLocation & "'.")

            NoApts_DisableCtrls()
        End Try
    End Sub

    ''' <summary>
    ''' Splits the file on line breaks and commas, sorts the pieces and joins the 4-character pieces
    ''' that pass the character check with "&gt;". Empty pieces are skipped without a message, and
    ''' every other piece is reported and dropped. Example: "KJFK,EGLL", a line break and "BIKF"
    ''' give "BIKF&gt;EGLL&gt;KJFK". Pieces are not trimmed, so "EGLL, KJFK" yields " KJFK" with
    ''' length 5, which is reported and dropped. Equal codes end up side by side and are all kept,
    ''' and a missing file throws from ReadAllText.
    ''' </summary>
    Public Function GetICAOsFromFile() As String
        Dim sUnique4ltrAptICAOsDelimited As String = ""
        Dim sFilePath As String = GetCurrentListFileInfo.FullName
        If sFilePath = "" Then
            MessageBox.Show("Failed to get file containing the current list of ETOPS alternates - please specify file location in the PPS Control Panel.",
                            "Unknown File Location", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            Dim sFileList As String = System.IO.File.ReadAllText(sFilePath)
            sFileList = sFileList.Trim()

            'Get all unique airport ICAOs from file:
            Dim lstSpltDiffLineEnding As New ArrayList
            Dim lstSpltDiffPriorCodeValues As New ArrayList
            Dim sbldrUnique4ltrAptICAOsDelimited As New Text.StringBuilder

            lstSpltDiffLineEnding.AddRange(SplitByLineBreak(sFileList))

            For Each sTheLine As String In lstSpltDiffLineEnding
                lstSpltDiffPriorCodeValues.AddRange(Split(sTheLine, ","))
            Next

            lstSpltDiffPriorCodeValues.Sort()

            For Each sICAOorOlderVals As String In lstSpltDiffPriorCodeValues
                With sbldrUnique4ltrAptICAOsDelimited
                    Select Case Len(sICAOorOlderVals)
                        Case 0
                            'Empty entries are skipped
                        Case 4
                            If Main.CheckForInvalidAptCodeChars(sICAOorOlderVals) = True Then
                                ' The separator goes only between codes, so the result never
                                ' starts or ends with ">".
                                If sbldrUnique4ltrAptICAOsDelimited.Length <> 0 Then
                                    .Append(">")
                                End If

                                .Append(sICAOorOlderVals)
                            Else
                                InformUserOfInvalidICAOTextReadFromFile(sICAOorOlderVals, sFilePath)
                            End If
                        Case Else
                            InformUserOfInvalidICAOTextReadFromFile(sICAOorOlderVals, sFilePath)
                    End Select
                End With
            Next

            sUnique4ltrAptICAOsDelimited = sbldrUnique4ltrAptICAOsDelimited.ToString
        End If
        Return sUnique4ltrAptICAOsDelimited
    End Function

    ''' <summary>
    ''' Builds a one-column "sAptICAO" table from the grid's ICAO cells, skipping null and empty
    ''' ones. This is the request payload for both the WX and NOTAMs services, so it follows the
    ''' grid as displayed, ad hoc airports included.
    ''' </summary>
    Public Function GetAllAptICAOsOfCurrentArea() As DataSet
        Dim dsAllAptICAOsOfCurrentArea As New DataSet

        'Create a single col db:
        Dim dtAptICAOsStore As DataTable = CreateDataTable_EROPSAreaAptICAOs()
        Dim drNewRow As DataRow

        'Iterate through the datgridview's rows and pick up all the ICAO values from the ICAO column:
        Dim n As Integer
        For n = 0 To dgrApts.Rows.Count - 1
            With dgrApts.Rows(n)
                If Not (.Cells("ICAO").Value Is Nothing OrElse .Cells("ICAO").Value.ToString.Length = 0) Then
                    With dtAptICAOsStore
                        drNewRow = .NewRow
                        drNewRow.Item("sAptICAO") = dgrApts.Rows(n).Cells("ICAO").Value.ToString()
                        .Rows.Add(drNewRow)
                    End With
                End If
            End With
        Next

        dsAllAptICAOsOfCurrentArea.Tables.Add(dtAptICAOsStore)
        Return dsAllAptICAOsOfCurrentArea
    End Function

    ''' <summary>
    ''' A single string column named "sAptICAO", the column name the WX and NOTAMs requests and
    ''' replies use.
    ''' </summary>
    Public Function CreateDataTable_EROPSAreaAptICAOs() As DataTable
        Dim dtEROPSAreaAptICAOsStore As New DataTable

        Dim col_sAptICAO As New DataColumn("sAptICAO")
        col_sAptICAO.DataType = System.Type.GetType("System.String")
        dtEROPSAreaAptICAOsStore.Columns.Add(col_sAptICAO)

        Return dtEROPSAreaAptICAOsStore
    End Function

    ''' <summary>
    ''' Builds the same single "sAptICAO" string column as CreateDataTable_EROPSAreaAptICAOs.
    ''' </summary>
    Public Function CreateDataTable_EROPSAreaApts() As DataTable
        Dim dtEROPSAreaAptsStore As New DataTable

        Dim col_sAptICAO As New DataColumn("sAptICAO")
        col_sAptICAO.DataType = System.Type.GetType("System.String")
        dtEROPSAreaAptsStore.Columns.Add(col_sAptICAO)

        Return dtEROPSAreaAptsStore
    End Function

#End Region

#Region "Get EROPS Area Airport WX and NOTAMS"
    ''' <summary>
    ''' Requests both panes and hides the outdated-information labels. Until the asynchronous
    ''' replies arrive, the panes show only their new search headings.
    ''' </summary>
    Public Sub RefreshWXAndNOTAMs()
        LoadWXForAllApts()
        LoadNOTAMsForAllApts()
        ClrOutdatedInfoMsgs()
    End Sub

    ''' <summary>
    ''' The heading set here is replaced when the reply arrives. When the grid has no ICAOs no
    ''' request is sent, and only the heading remains.
    ''' </summary>
    Public Sub LoadWXForAllApts()
        '1. Load WX
        txtWXSearchHeading.Clear()
        rtxWXBody.Clear()

        txtWXSearchHeading.Text = "(WX search performed " & Format(DateTime.UtcNow, "yyyy-MM-dd HH:mm:ss") & " UTC. Searched for METAR, TAF and LONG TAF.) "

        Dim dsAllAptICAOsOfCurrentArea As DataSet = GetAllAptICAOsOfCurrentArea()
        If dsAllAptICAOsOfCurrentArea.Tables(0).Rows.Count > 0 Then
            asyncLoadWXForAllAptICAOsInAnArea(dsAllAptICAOsOfCurrentArea)
        End If

        c_iStartNewHdgSearchAt = 0
    End Sub

    Public Sub LoadNOTAMsForAllApts()
        '2. Load NOTAMS
        txtNOTAMsSearchHeading.Clear()
        rtxNOTAMsBody.Clear()

        txtNOTAMsSearchHeading.Text = "(NOTAMs search performed " & Format(DateTime.UtcNow, "yyyy-MM-dd HH:mm:ss") & " UTC. Searched for any apt ICAO NOTAMs.) "

        Dim dsAllAptICAOsOfCurrentArea As DataSet = GetAllAptICAOsOfCurrentArea()
        If dsAllAptICAOsOfCurrentArea.Tables(0).Rows.Count > 0 Then
            asyncLoadNOTAMsForAllAptICAOsInAnArea(dsAllAptICAOsOfCurrentArea)
        End If

        c_iStartNewHdgSearchAt = 0
    End Sub
#End Region

#Region "Produce Usable EROPS Alternates Specification"
    ''' <summary>
    ''' Collects the ICAO of every row whose Usable cell is 1 or True, skipping null and DBNull
    ''' cells, comma separated in grid display order. A comma is added once the builder holds more
    ''' than 3 characters, that is, after the first 4-letter code. Example: ticked KJFK and EGLL, in
    ''' that order, give "KJFK,EGLL". An empty result shows the error label, and any other result
    ''' hides it.
    ''' </summary>
    Public Function GetUsableAlternatesSpecified() As String
        Dim oSBAltsSpecified As New StringBuilder()

        With dgrApts
            Dim n As Integer
            For n = 0 To .Rows.Count - 1
                If Not (.Rows(n).Cells("Usable").Value Is Nothing) And _
                    Not (IsDBNull(.Rows(n).Cells("Usable").Value)) Then

                    If .Rows(n).Cells("Usable").Value = 1 Or .Rows(n).Cells("Usable").Value = True Then
                        If oSBAltsSpecified.Length > 3 Then
                            oSBAltsSpecified.Append(",")
                        End If
                        oSBAltsSpecified.Append(.Rows(n).Cells("ICAO").Value)
                    End If
                End If
            Next
        End With


        If oSBAltsSpecified.ToString = "" Then
            DisplayErrorLabel("No check marked airports to save as usable ETOPS alternates" & vbCrLf &
                              " - use 'Cancel' button if you wish to exit")
        Else
            lblMsgsToUser.Visible = False
        End If

        Return oSBAltsSpecified.ToString
    End Function
#End Region

#Region "Write Usable EROPS Alternates Specification to the current list File"
    ''' <summary>
    ''' Overwrites the list file in c_CommDir with the given text as it stands, and GetICAOsFromFile
    ''' reads that comma form back. Any I/O exception shows the path in the error label and returns
    ''' False.
    ''' </summary>
    Public Function WriteSpecifiedEROPSAlternatesToFile(sUsableAlternatesSpecified As String) As Boolean
        Dim bFileWritten As Boolean = False
        Dim sTheStrmWriterFullPath As String = GetCurrentListFileInfo.FullName

        Try
            Using oWStream As New StreamWriter(sTheStrmWriterFullPath, False) 'write over an existing file, do not append to it :-)
                oWStream.Write(sUsableAlternatesSpecified)
                oWStream.Close()
            End Using

            bFileWritten = True
        Catch ex As Exception
            DisplayErrorLabel("Failed to save specified usable ETOPS alternates to current list file" & vbCrLf &
                              "'" & sTheStrmWriterFullPath & "'. Please try again.")
            bFileWritten = False
        End Try

        Return bFileWritten
    End Function
#End Region

#Region "Cleaer and Create New Datatable for Specified EROPS Area Airports"
    ''' <summary>
    ''' Discards any previous dataset and builds a new one whose single table comes from
    ''' Main.CreateDataTable, with the two flags passed on to it. Callers must rebind dgrApts
    ''' afterwards, since the grid still points at the old table.
    ''' </summary>
    Public Sub Initiate_c_dsEROPSAreaApts(Optional ByVal boAddUsableClmnFlag As Boolean = True,
                                          Optional ByVal boOfflineFlag As Boolean = False)
        If Not c_dsEROPSAreaApts Is Nothing Then
            c_dsEROPSAreaApts.Clear()
            c_dsEROPSAreaApts = Nothing
        End If

        c_dsEROPSAreaApts = New DataSet
        c_dsEROPSAreaApts.Tables.Add(Main.CreateDataTable(boAddUsableClmnFlag, False, boOfflineFlag))
    End Sub
#End Region

#Region "Add Check Box Column to DataGridView"
    ''' <summary>
    ''' Added once, before any DataSource is set, so it becomes column 0. DataPropertyName ties it
    ''' to the table's Usable column, and NullValue False draws DBNull cells unchecked.
    ''' ModifyLayoutOfDataGridView relies on this position when it names column 0 "Usable".
    ''' </summary>
    Public Sub AddChkBoxClmnToDataGridView()
        Dim oChkbxCol As New DataGridViewCheckBoxColumn

        'Boolean values will return null unless the underlying datatable data structure had been initiated with a value - in such a case, you need to validate for the dbnull value by using the IsDBNull() function:
        With oChkbxCol
            .DefaultCellStyle = New DataGridViewCellStyle With {
                .Font = New Font("Courier New", 8.25),
                .NullValue = False,
                .Alignment = DataGridViewContentAlignment.MiddleCenter
            }

            .HeaderText = "Usable"
            .ToolTipText = "Check/Uncheck to Specify/De-select an Airport as Usable"
            .Resizable = DataGridViewTriState.False
            .SortMode = DataGridViewColumnSortMode.Automatic
            .DataPropertyName = "Usable"
            .MinimumWidth = 65
            .Width = 65
        End With

        dgrApts.Columns.Add(oChkbxCol)
    End Sub

#End Region

#Region "Inform User of Invalid ICAOs Found in Current List File"
    ''' <summary>
    ''' Shows one modal message per rejected entry, so a file with many bad entries produces that
    ''' many dialogs during a load.
    ''' </summary>
    Public Sub InformUserOfInvalidICAOTextReadFromFile(sTheInvalidICAO As String, sFullPathOfFileRead As String)
        MessageBox.Show("'" & sTheInvalidICAO & "' not recognized as an airport ICAO code." & vbCrLf &
                        "(Source file: '" & sFullPathOfFileRead & "')." & vbCrLf & vbCrLf &
                        "'" & sTheInvalidICAO & "' will be ignored.",
                        "Unrecognizable ICAO Airport Code Read From File",
                        MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

#End Region

#Region "Set UI Web Connection Specific Status - GUI Management Centre"
    ''' <summary>
    ''' Applies every control setting for the status. Offline appends the title suffix and the label
    ''' note once each, switches the tooltips to ICAO only, adds the two pseudo entries if missing
    ''' and selects the current-list entry, which raises SelectedIndexChanged and loads the file
    ''' offline. ConnectionAttempt disables the dropdown, code entry and grid and shows the
    ''' connection error, and btnReloadAreas, relabelled Connect, then runs the names load again.
    ''' Online removes the suffix and re-enables the controls, with Manage Areas enabled only if
    ''' c_boCompanySettingsAdminRights is True.
    ''' </summary>
    Public Sub SetUIMode()
        Dim sTextValue As String
        Dim sTooltipValue As String
        Dim sAdHocExplain As String = vbCrLf & "NOTE: Ad Hoc airports are not saved to any area, use Manage Areas for this " & _
                                      "(management of ETOPS areas requires CB company settings admin rights and is not available in offline mode)."

        Select Case c_sWebConnStatus
            Case WebConnectionStatus.Offline
                ' InStr returns 0 when the text is absent, so the suffix is appended only once
                ' however often the mode is applied.
                If InStr(Me.Text, " - OFFLINE MODE") <= 0 Then
                    Me.Text = Me.Text + " - OFFLINE MODE"
                End If

                ddlEROPSArea.Enabled = True
                DisplayInfoLabel("")

                With lblAreaHdgLead
                    If InStr(.Text, " (OFFLINE - ICAO codes ONLY)") <= 0 Then
                        .Text += " (OFFLINE - ICAO codes ONLY)"
                    End If
                End With

                btnReloadAreas.Text = "Connect"

                btnManageAreas.Enabled = False

                lblIATAorICAO.Text = "ICAO:"
                sTooltipValue = "Type ICAO code of temporary ad hoc airport to add and press 'Enter'/'Return' key or click 'Add Apt' button."
                sTooltipValue = sTooltipValue + sAdHocExplain
                ToolTip1.SetToolTip(txtNewAptIATAorICAO, sTooltipValue)
                sTooltipValue = "Add temporary ad hoc airport specified by ICAO in the 'ICAO' textbox."
                sTooltipValue = sTooltipValue + sAdHocExplain
                ToolTip1.SetToolTip(btnAddApt, sTooltipValue)

                txtNewAptIATAorICAO.Enabled = True
                With dgrApts
                    .Enabled = True
                    .UseWaitCursor = False
                End With

                With ddlEROPSArea
                    'Add the current list of airports from the single place file:
                    If Not .Items.Contains("[ Current list (from file) ]") Then
                        .Items.Add("[ Current list (from file) ]")
                    End If

                    'Do choice option 2:
                    If Not .Items.Contains("[ None ]") Then
                        .Items.Add("[ None ]")
                    End If

                    .SelectedItem = "[ Current list (from file) ]"
                End With

                lblLoadingData.Visible = False
                ' The WX and NOTAMs tabs stay disabled offline and while retrying, since their
                ' content comes only from the web services.
                TabControl1.Enabled = False


                btnReloadApts.Enabled = True
                btnRefresh.Enabled = False

            Case WebConnectionStatus.ConnectionAttempt
                DisplayErrorLabel(c_sWSConnectionErrMsg)
                If InStr(Me.Text, " - OFFLINE MODE") <= 0 Then
                    Me.Text = Me.Text + " - OFFLINE MODE"
                End If

                ddlEROPSArea.Enabled = False
                lblAreaHdgLead.Text = "Airports in ETOPS Area and/or any added temporary Ad hoc airports:"
                btnReloadAreas.Text = "Connect"
                btnManageAreas.Enabled = False
                txtNewAptIATAorICAO.Enabled = False
                btnAddApt.Enabled = False

                With dgrApts
                    .Enabled = False
                    .UseWaitCursor = False
                End With

                lblLoadingData.Visible = False
                TabControl1.Enabled = False


                btnRefresh.Enabled = False

            Case WebConnectionStatus.Online
                If InStr(Me.Text, " - OFFLINE MODE") > 0 Then
                    Me.Text = Replace(Me.Text, " - OFFLINE MODE", "")
                End If

                ddlEROPSArea.Enabled = True
                DisplayInfoLabel("")
                lblAreaHdgLead.Text = "Airports in ETOPS Area and/or any added temporary Ad hoc airports:"
                btnReloadAreas.Text = "Reload Areas"

                'Determine on user specific admin rights:
                If c_boCompanySettingsAdminRights = True Then
                    btnManageAreas.Enabled = True
                End If

                lblIATAorICAO.Text = "IATA or ICAO:"
                sTooltipValue = "Type IATA or ICAO code of temporary ad hoc airport to add and press 'Enter'/'Return' key or click 'Add Apt' button."
                sTooltipValue = sTooltipValue + sAdHocExplain
                ToolTip1.SetToolTip(txtNewAptIATAorICAO, sTooltipValue)
                sTooltipValue = "Add temporary ad hoc airport specified by IATA or ICAO in the 'IATA or ICAO' textbox."
                sTooltipValue = sTooltipValue + sAdHocExplain
                ToolTip1.SetToolTip(btnAddApt, sTooltipValue)

                txtNewAptIATAorICAO.Enabled = True
                With dgrApts
                    .Enabled = True
                    .UseWaitCursor = False
                End With

                ddlEROPSArea.Enabled = True
                lblLoadingData.Visible = False
                TabControl1.Enabled = True


                btnReloadApts.Enabled = True
                btnRefresh.Enabled = True

        End Select

    End Sub

#End Region

#Region "Clear Up GUI as Appropriate (Redundant ? WX and NOTAM won't do this :-)"
    ''' <summary>
    ''' Empties both panes and their search headings but leaves the outdated-information labels as
    ''' they are.
    ''' </summary>
    Public Sub ClearInfo()
        txtWXSearchHeading.Text = ""
        rtxWXBody.Clear()
        txtNOTAMsSearchHeading.Text = ""
        rtxNOTAMsBody.Clear()
    End Sub
#End Region

#Region "Clear up WX and NOTAMS in the Event of Area / Airports Added/Removed"
    ''' <summary>
    ''' Unlike ClearInfo, this also shows the given text in both outdated-information labels,
    ''' telling the user why the panes are empty.
    ''' </summary>
    Public Sub ClearWXNOTAMsInfo(sTextToDisplay As String)
        txtWXSearchHeading.Text = ""
        rtxWXBody.Clear()

        lblOutdatedInfoMsg_WX.Text = sTextToDisplay
        lblOutdatedInfoMsg_WX.Visible = True

        txtNOTAMsSearchHeading.Text = ""
        rtxNOTAMsBody.Clear()

        lblOutdatedInfoMsg_NOTAMs.Text = sTextToDisplay
        lblOutdatedInfoMsg_NOTAMs.Visible = True
    End Sub
#End Region

#Region "Add Data Row Entry to EROPS Area Apts Dataset Table (from associated ManageEROPSAreas sub rtns)"
    ''' <summary>
    ''' Creates and binds an ICAO-only table on first use, and a code already in the ICAO column
    ''' only refocuses the textbox. After the first row is added the table is bound again so the
    ''' layout step sees the columns, and the new row is then made current and the grid sorted by
    ''' ICAO. btnAddApt_ActionOf ensures the code is 4 characters when offline.
    ''' </summary>
    Public Sub AddDataRow_OfflineMode(sEntryText As String)
        Dim boLoadCurrentListFromFileFirstOption As Boolean = True
        Dim boAddDataRow_OfflineMode As Boolean = True

        If c_dsEROPSAreaApts Is Nothing Then
            Initiate_c_dsEROPSAreaApts(boLoadCurrentListFromFileFirstOption, boAddDataRow_OfflineMode)

            'Assign datasource to the datagridview:
            dgrApts.DataSource = c_dsEROPSAreaApts.Tables(0)
            ModifyLayoutOfDataGridView(boAddDataRow_OfflineMode)
        End If

        If AptAlreadyPartOfArea_Chk(sEntryText) = False Then
            'Store the apt in the tbl:
            AddDataRow(False, sEntryText, , , , True)

            'Update the dgrview assigned datasource:
            If c_dsEROPSAreaApts.Tables(0).Rows.Count = 1 Then
                dgrApts.DataSource = c_dsEROPSAreaApts.Tables(0)
                ModifyLayoutOfDataGridView(boAddDataRow_OfflineMode)
            End If

            UpdateCurrentAptICAO(sEntryText) 'this will auto populate / update the GUI
            txtNewAptIATAorICAO.Text = ""
            UpdateSortClmn("ICAO")
            SetCurrentCell(c_sCurrentAptICAO, dgrApts.Columns("ICAO").Index)

            NoApts_DisableCtrls(True)
        Else
            FocusAndSelect(txtNewAptIATAorICAO)
        End If
    End Sub
#End Region

#Region "Modify the Layout of the DataGridView Object"

    ''' <summary>
    ''' Column 0 is renamed "Usable" so its cells can be read by that name. Offline tables have no
    ''' IATA, Name or AptHeading columns, so those are set up only online. AptHeading stays hidden
    ''' because it only supplies the pane headings.
    ''' </summary>
    Private Sub ModifyLayoutOfDataGridView(Optional ByVal boOffline As Boolean = False)
        With dgrApts.Columns(0)
            .Width = 65
            .Resizable = DataGridViewTriState.False
            .Name = "Usable"
        End With

        If Not boOffline Then
            With dgrApts.Columns("IATA")
                .Width = 65
                .Resizable = DataGridViewTriState.False
                .ReadOnly = True
            End With
        End If

        With dgrApts.Columns("ICAO")
            .Width = 60
            .Resizable = DataGridViewTriState.False
            .ReadOnly = True
        End With

        If Not boOffline Then
            With dgrApts.Columns("Name")
                .Width = 233
                .Resizable = DataGridViewTriState.False
                .ReadOnly = True
            End With
        End If

        If Not boOffline Then
            With dgrApts.Columns("AptHeading")
                .Visible = False
                .ReadOnly = True
            End With
        End If
    End Sub

#End Region

#Region "Get Stored Heading in c_dsEROPSAreaApts Dataset for a Given Airport ICAO"

    ''' <summary>
    ''' Looks up the heading for an ICAO in the grid's table, doubling single quotes for the Select
    ''' filter. Only a single match returns the heading; no match, several matches or a Select
    ''' failure return the bracketed placeholder.
    ''' </summary>
    Public Function GetAptHeading_FromDataGridViewDataSource(sTheAptICAO As String) As String
        Dim sAptHeading As String = "[ Error generating airport heading ]"
        Dim foundRows As DataRow() = Nothing

        Try
            foundRows = c_dsEROPSAreaApts.Tables(0).Select("ICAO='" & Replace(sTheAptICAO, "'", "''") & "'")
        Catch ex As Exception
        End Try

        If foundRows IsNot Nothing Then
            If foundRows.Length = 1 Then
                sAptHeading = CType(foundRows.GetValue(0), DataRow).Item("AptHeading")
            End If
        End If

        Return sAptHeading
    End Function

#End Region

#Region "Find and Apply a Text Style to Specified Text in a Rich Text Box (Returns Location of End of Heading Value Specified)"

    ''' <summary>
    ''' Bolds a heading already appended to the box and returns the offset just after the bolded
    ''' text, or 0 if nothing was selected. Headings longer than 65 characters are treated as two
    ''' lines, each found and bolded separately, with the second searched from the end of the first.
    ''' Example: a short heading found at 200 with length 14 returns 214.
    ''' </summary>
    Private Function ApplyAptHeadingStyle(oTheRtfBox As System.Windows.Forms.RichTextBox, sTheTextToApplyStyleTo As String, Optional iStartSearchAtLocation As Integer = 0) As Integer
        Dim iEndOfHeadingStartOfCtrls As Integer = 0

        If Len(sTheTextToApplyStyleTo) > 65 Then
            Dim lsRowsToApplyStyleIn As New ArrayList

            '1. Split into array for each line:
            lsRowsToApplyStyleIn.AddRange(SplitByLineBreak(sTheTextToApplyStyleTo))

            With oTheRtfBox
                '2. Find first line text:                
                '3. With first line start find, then apply style to first line in the rich textbox specified:
                .Find(lsRowsToApplyStyleIn(0), iStartSearchAtLocation, RichTextBoxFinds.None)

                '2. Apply a font style to the rich text selected:
                If .SelectionFont IsNot Nothing Then
                    .SelectionFont = New System.Drawing.Font("Verdana", 10, System.Drawing.FontStyle.Bold)
                    iEndOfHeadingStartOfCtrls = .SelectionStart + .SelectionLength
                End If

                '3. With second line start find, then apply style to second line in the rich textbox specified:
                '- NOTE: two lines only containing airport header
                .Find(lsRowsToApplyStyleIn(1), iEndOfHeadingStartOfCtrls, RichTextBoxFinds.None)

                '2. Apply a font style to the rich text selected:
                If .SelectionFont IsNot Nothing Then
                    .SelectionFont = New System.Drawing.Font("Verdana", 10, System.Drawing.FontStyle.Bold)
                    iEndOfHeadingStartOfCtrls = .SelectionStart + .SelectionLength
                End If
            End With
        Else
            With oTheRtfBox
                '1. Find first line text:
                .Find(sTheTextToApplyStyleTo, iStartSearchAtLocation, RichTextBoxFinds.None)

                '2. Apply a font style to the rich text selected:
                If .SelectionFont IsNot Nothing Then
                    .SelectionFont = New System.Drawing.Font("Verdana", 10, System.Drawing.FontStyle.Bold)
                    iEndOfHeadingStartOfCtrls = .SelectionStart + .SelectionLength
                End If
            End With
        End If

        Return iEndOfHeadingStartOfCtrls
    End Function

    ''' <summary>
    ''' Splits on CRLF if the text contains one, otherwise on LF, and otherwise returns the whole
    ''' text; null or empty input returns one empty string. Example: "A", CRLF, "B", LF, "C"
    ''' contains a CRLF, so only that splits it, giving "A" and "B"+LF+"C".
    ''' </summary>
    Private Function SplitByLineBreak(sTheTextToApplyStyleTo As String) As ICollection
        Dim colTheStringSeperatedByLineBreaks As ICollection
        If String.IsNullOrEmpty(sTheTextToApplyStyleTo) Then
            colTheStringSeperatedByLineBreaks = New List(Of String)(New String() {""})
        Else
            If sTheTextToApplyStyleTo.Contains(vbCrLf) Then
                colTheStringSeperatedByLineBreaks = sTheTextToApplyStyleTo.Split(New String() {vbCrLf}, StringSplitOptions.None)
            ElseIf sTheTextToApplyStyleTo.Contains(vbLf) Then
                colTheStringSeperatedByLineBreaks = sTheTextToApplyStyleTo.Split(vbLf.ToCharArray())
            Else
                colTheStringSeperatedByLineBreaks = New List(Of String)(New String() {sTheTextToApplyStyleTo})
            End If
        End If

        Return colTheStringSeperatedByLineBreaks
    End Function

#End Region

#Region "Scroll to Airport Heading Text"


    ''' <summary>
    ''' Needs a current grid row, and searches for "Airport", two spaces and the current ICAO.
    ''' </summary>
    Private Sub ScrollToAptHdg(eInfoRtfBox As InfoType)
        If Not IsNothing(dgrApts.CurrentRow) Then
            Select Case eInfoRtfBox
                Case InfoType.WX
                    ScrollToAptHeadingText(rtxWXBody, "Airport  " & c_sCurrentAptICAO)
                Case InfoType.NOTAMs
                    ScrollToAptHeadingText(rtxNOTAMsBody, "Airport  " & c_sCurrentAptICAO)
                Case InfoType.BothWXAndNOTAMs
                    ScrollToAptHeadingText(rtxWXBody, "Airport  " & c_sCurrentAptICAO)
                    ScrollToAptHeadingText(rtxNOTAMsBody, "Airport  " & c_sCurrentAptICAO)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Steps through case-sensitive matches and scrolls to the first one whose selection is bold,
    ''' that is, a heading styled by ApplyAptHeadingStyle, skipping mentions in the body text. With
    ''' no bold match the box is not scrolled.
    ''' </summary>
    Private Sub ScrollToAptHeadingText(oTheRtfBox As System.Windows.Forms.RichTextBox, sTheTextToScrollTo As String)
        Dim iStartSearchPosition As Integer = 0
        Dim iCurrentFindIdx As Integer
        Dim rtxText As String

        With oTheRtfBox
            rtxText = .Text
            iCurrentFindIdx = .Find(sTheTextToScrollTo, iStartSearchPosition, RichTextBoxFinds.MatchCase)

            If iCurrentFindIdx <> -1 Then
                'For data redundancy:
                'because the current list of alternates has changed (.e.g. addition / removal of diversion apt) - 
                'WX and NOTAMs text for the existing apts for the current alternates may not get loaded only for 
                'existing aptICAOs and not ones now without a current heading - the most likely situation being
                'that the new one has just been added.
                While iCurrentFindIdx <> -1
                    If .SelectionFont.Bold = True Then
                        .ScrollToCaret()
                        Exit While
                    Else
                        ' The next search starts just past this match, so no match is found twice
                        ' and the loop ends when Find returns -1.
                        iStartSearchPosition = iCurrentFindIdx + Len(sTheTextToScrollTo)
                        iCurrentFindIdx = .Find(sTheTextToScrollTo, iStartSearchPosition, RichTextBoxFinds.MatchCase)
                    End If
                End While
            End If
        End With
    End Sub

    ''' <summary>
    ''' Paints every non-bold, case-sensitive occurrence in red bold Courier New. Bold matches, such
    ''' as text inside headings, are left as they are.
    ''' </summary>
    Private Sub BoldRedText(oTheRtfBox As System.Windows.Forms.RichTextBox, sTheTextToApplyStyleTo As String)
        Dim iStartSearchPosition As Integer = 0
        Dim iCurrentFindIdx As Integer

        With oTheRtfBox
            iCurrentFindIdx = .Find(sTheTextToApplyStyleTo, iStartSearchPosition, RichTextBoxFinds.MatchCase)

            If iCurrentFindIdx <> -1 Then
                While iCurrentFindIdx <> -1
                    If .SelectionFont.Bold = False Then
                        .SelectionColor = Color.Red
                        .SelectionFont = New System.Drawing.Font("Courier New", 9, FontStyle.Bold)
                    End If

                    iStartSearchPosition = iCurrentFindIdx + Len(sTheTextToApplyStyleTo)
                    iCurrentFindIdx = .Find(sTheTextToApplyStyleTo, iStartSearchPosition, RichTextBoxFinds.MatchCase)
                End While
            End If
        End With
    End Sub

#End Region

#Region "Toggle Command and Tooltip Control Properties"

    ''' <summary>
    ''' Flips the control between the two texts and sets the tooltip that belongs to the new text.
    ''' Any text other than the first counts as the second state.
    ''' </summary>
    Private Sub ToggleCmdControl_UpdateTextAndTooltip(cmdCtrl As System.Windows.Forms.Control, totCtrl As System.Windows.Forms.ToolTip, sCmdCtrlTxt1 As String, sCmdCtrlTxt2 As String, sTooltipTxt1 As String, sTooltipTxt2 As String)

        Dim sTooltipTxt As String = ""
        With cmdCtrl
            If .Text.ToString = sCmdCtrlTxt1 Then
                .Text = sCmdCtrlTxt2
                sTooltipTxt = sTooltipTxt2
            Else
                .Text = sCmdCtrlTxt1
                sTooltipTxt = sTooltipTxt1
            End If
        End With


        ToolTip1.SetToolTip(cmdCtrl, sTooltipTxt)
    End Sub

#End Region

#Region "Clear Up lblMsgsToUser Display Text"

    ''' <summary>
    ''' Hides the message label without clearing its text.
    ''' </summary>
    Public Sub ClearErrMsgs()
        lblMsgsToUser.Visible = False
    End Sub

#End Region

#Region "Display lblMsgsToUser Text"

    ''' <summary>
    ''' Shows red text and also sets it as the label's tooltip, so a long message can be read in
    ''' full.
    ''' </summary>
    Public Sub DisplayErrorLabel(sErrTxt As String)
        With lblMsgsToUser
            .Text = sErrTxt
            .ForeColor = Color.Red
            .Visible = True
        End With
        ToolTip1.SetToolTip(lblMsgsToUser, lblMsgsToUser.Text)
    End Sub

#End Region

#Region "Display InfoLabel Text"

    ''' <summary>
    ''' Shows green text. Handlers pass an empty string to clear the previous message while the
    ''' label stays visible.
    ''' </summary>
    Public Sub DisplayInfoLabel(sInfoTxt As String)
        With lblMsgsToUser
            .Text = sInfoTxt
            .ForeColor = Color.Green
            .Visible = True
        End With
    End Sub

#End Region

#Region "Set Current Cell by Datagridview Row ICAO Value"
    ''' <summary>
    ''' Finds the first grid row whose ICAO matches exactly and makes that row's cell in the given
    ''' column current, scrolling it to the top. With no match the current cell is left unchanged.
    ''' Example: an ICAO in the third row with column 2 selects cell (2, 2).
    ''' </summary>
    Public Sub SetCurrentCell(sTheICAO As String, iTheClmnIdx As Integer)
        Dim boKeyCode As Boolean = False
        Dim iRowIdx As Integer = 0

        For Each row As DataGridViewRow In dgrApts.Rows
            If row.Cells("ICAO").Value.ToString = sTheICAO Then
                boKeyCode = True
                Exit For
            End If

            iRowIdx += 1
        Next

        If boKeyCode = True Then
            With dgrApts
                .CurrentCell = .Item(iTheClmnIdx, iRowIdx)
                .FirstDisplayedCell = .CurrentCell
            End With
        End If
    End Sub
#End Region

#Region "Boolean Check to Determine Area Name in DropDownList"

    ''' <summary>
    ''' Exact, case-sensitive match against the AreaName column of the loaded names. No dataset, or
    ''' a table with no rows, gives False.
    ''' </summary>
    Public Function AreaNameContainedInAreasDropDownList_Chk(sAreaNameToChk As String) As Boolean
        Dim boAreaFound As Boolean

        If Not c_dsEROPSAreaNames Is Nothing Then
            If c_dsEROPSAreaNames.Tables(0).Rows.Count > 0 Then
                For Each row As DataRow In c_dsEROPSAreaNames.Tables(0).Rows
                    If row.Item("AreaName").ToString = sAreaNameToChk Then
                        Return True
                    End If
                Next
            Else
                boAreaFound = False
            End If
        Else
            boAreaFound = False
        End If

        Return boAreaFound
    End Function

#End Region

#Region "Boolean Check to Determine If Apt is Already Part of Area"

    ''' <summary>
    ''' The code length picks the column: 3 checks IATA, 4 checks ICAO, and any other length returns
    ''' True, so callers refuse the add. Matching is exact and case-sensitive, and callers pass
    ''' uppercase codes.
    ''' </summary>
    Public Function AptAlreadyPartOfArea_Chk(sICAOorIATAValue As String) As Boolean
        Dim boAptAlreadyPartOfArea As Boolean
        Dim sAptField As String

        Select Case Len(sICAOorIATAValue)
            Case 3
                'An IATA:
                sAptField = "IATA"
            Case 4
                'An ICAO:
                sAptField = "ICAO"
            Case Else
                'Can't get here, but for completeness purposes, if more than 4 and more than 3:
                Return True
        End Select

        If Not c_dsEROPSAreaApts Is Nothing Then
            If c_dsEROPSAreaApts.Tables(0).Rows.Count > 0 Then
                For Each row As DataRow In c_dsEROPSAreaApts.Tables(0).Rows
                    If row.Item(sAptField).ToString = sICAOorIATAValue Then
                        Return True
                    End If
                Next
            Else
                boAptAlreadyPartOfArea = False
            End If
        Else
            boAptAlreadyPartOfArea = False
        End If

        Return boAptAlreadyPartOfArea
    End Function

#End Region

#Region "Add Data Row Entry to EROPS Area Apts Dataset Table"

    ''' <summary>
    ''' Cell positions depend on the table shape: online 0 Usable, 1 IATA, 2 ICAO, 3 Name, 4
    ''' AptHeading; offline 0 Usable, 1 ICAO. Does nothing when no dataset exists. AcceptChanges
    ''' marks the row as unchanged right away.
    ''' </summary>
    Public Sub AddDataRow(boCell0Value As Boolean, sCell1Value As String, Optional sCell2Value As String = "",
                          Optional sCell3Value As String = "", Optional ByVal sCell4Value As String = "",
                          Optional ByVal boOfflineFlag As Boolean = False)
        If c_dsEROPSAreaApts IsNot Nothing Then
            With c_dsEROPSAreaApts.Tables(0)
                Dim drNewRow As DataRow = c_dsEROPSAreaApts.Tables(0).NewRow

                'Updating table with new row entry values:
                drNewRow.Item(0) = boCell0Value
                If Not boOfflineFlag Then
                    drNewRow.Item(1) = sCell1Value 'IATA
                End If

                If Not boOfflineFlag Then
                    drNewRow.Item(2) = sCell2Value 'ICAO
                Else
                    drNewRow.Item(1) = sCell1Value 'ICAO
                End If

                If Not boOfflineFlag Then
                    drNewRow.Item(3) = sCell3Value 'Apt name
                End If

                If Not boOfflineFlag Then
                    drNewRow.Item(4) = sCell4Value 'Apt heading
                End If

                'Adding table with new row:
                .Rows.Add(drNewRow)
                .AcceptChanges()
            End With
        End If
    End Sub

#End Region

#Region "Update Current Airport ICAO Tracking Variable"

#Region "Update Current AptICAO"

    ''' <summary>
    ''' Changes the current ICAO only when the new and current values are both non-empty and differ,
    ''' moving the old value into previous. Example: current "EGLL" and new "KJFK" give previous
    ''' "EGLL" and current "KJFK"; with current "" nothing changes. The clear flag empties previous
    ''' in every case.
    ''' </summary>
    Public Sub UpdateCurrentAptICAO(sNewCurrentAptICAO As String, Optional ByVal boClearValueForPreviousApt As Boolean = False)
        If sNewCurrentAptICAO <> "" And c_sCurrentAptICAO <> "" Then
            If sNewCurrentAptICAO <> c_sCurrentAptICAO Then
                c_sPreviousAptICAO = c_sCurrentAptICAO
                c_sCurrentAptICAO = sNewCurrentAptICAO
            End If
        End If

        If boClearValueForPreviousApt Then
            c_sPreviousAptICAO = ""
        End If
    End Sub

    ''' <summary>
    ''' Applies the grid's sort again after rows change. A sort on Usable, IATA or Name keeps its
    ''' column and direction. A sort on ICAO or any other column switches to the column of the code
    ''' type just entered (ICAO if none) in the same direction. With no sort yet, it sorts ascending
    ''' by that column. Example: a grid sorted by Name descending stays so after an IATA add, while
    ''' one sorted by ICAO ascending becomes IATA ascending.
    ''' </summary>
    Public Sub UpdateSortClmn(Optional sAptCodeTypeEntered As String = "")
        Dim newClmn As DataGridViewColumn = dgrApts.SortedColumn
        If Not newClmn Is Nothing Then
            Dim direction As ComponentModel.ListSortDirection
            If dgrApts.SortOrder = SortOrder.Ascending Then
                direction = ComponentModel.ListSortDirection.Ascending
            Else
                direction = ComponentModel.ListSortDirection.Descending
            End If

            Select Case newClmn.Name
                Case "Usable", "IATA", "Name"
                    dgrApts.Sort(dgrApts.Columns(newClmn.Name), direction)
                Case Else
                    If sAptCodeTypeEntered = "" Then
                        dgrApts.Sort(dgrApts.Columns("ICAO"), direction)
                    Else
                        dgrApts.Sort(dgrApts.Columns(sAptCodeTypeEntered), direction)
                    End If
            End Select
        Else
            If sAptCodeTypeEntered = "" Then
                dgrApts.Sort(dgrApts.Columns("ICAO"), ComponentModel.ListSortDirection.Ascending)
            Else
                If Not dgrApts Is Nothing Then
                    dgrApts.Sort(dgrApts.Columns(sAptCodeTypeEntered), ComponentModel.ListSortDirection.Ascending)
                End If

            End If
        End If
    End Sub

#End Region

#End Region

#Region "Show the Manage EROPS Areas Dialog and Act Accordingly (Updates Areas Lists)"
    ''' <summary>
    ''' Opens the area manager modally for the selected area, then reads the label's text. The
    ''' default text means nothing needs refreshing, an empty string means reload the area names,
    ''' and any other text is taken as the renamed area, stored as current and reloaded so the names
    ''' callback reselects it. Resetting the label to its default keeps a later call from seeing
    ''' this result.
    ''' </summary>
    Public Sub ShowAptAreasManagerDialog()
        Dim manageAreas As ManageEROPSAreas = New ManageEROPSAreas()
        manageAreas.ActiveArea = ddlEROPSArea.Text
        manageAreas.ShowDialog()

        ' An area name was changed in ManageEROPSAreas form (in the meantime):
        Dim sAreaNameChange_ValueOfAnyLastChange As String = lblManageEROPSAreas_AreaNameChange_ValueOfAnyLastChange.Text
        Select Case sAreaNameChange_ValueOfAnyLastChange
            Case "AreaNameChange_ValueOfAnyLastChange"
                'No area name change has been detected and no refresh of area names is required:
                lblManageEROPSAreas_AreaNameChange_ValueOfAnyLastChange.Text = "AreaNameChange_ValueOfAnyLastChange"
            Case ""
                'Reset the lblManageEROPSAreas_AreaNameChange_ValueOfAnyLastChange text to default value:
                lblManageEROPSAreas_AreaNameChange_ValueOfAnyLastChange.Text = "AreaNameChange_ValueOfAnyLastChange"

                'No area change detected, but have to refresh the area names:
                ReloadAreas()
            Case Else
                'An area rename change has been detected and a refresh of area names is required (named areas removed and created and names contained in both sets for the old and new areas):
                c_sCurrentAreaName = sAreaNameChange_ValueOfAnyLastChange
                ReloadAreas()
        End Select
    End Sub
#End Region

#Region "Set Focus on and Select the Contents of a Given TextBox"
    Public Sub FocusAndSelect(oTheTextBox As TextBox)
        With oTheTextBox
            .Focus()
            .SelectAll()
        End With
    End Sub
#End Region

#Region "Clear Up any Outdated Information Control Messages"
    Public Sub ClrOutdatedInfoMsgs()
        lblOutdatedInfoMsg_WX.Visible = False
        lblOutdatedInfoMsg_NOTAMs.Visible = False
    End Sub
#End Region

#Region "Write File Attempt"
    ''' <summary>
    ''' Writes only when at least one airport is ticked. Otherwise it returns False and leaves the
    ''' error label set by GetUsableAlternatesSpecified.
    ''' </summary>
    Private Function WriteFileAttempt() As Boolean
        Dim boFileWritten As Boolean = False
        Dim sUsableAlternatesSpecified As String = GetUsableAlternatesSpecified()

        If sUsableAlternatesSpecified <> "" Then
            boFileWritten = WriteSpecifiedEROPSAlternatesToFile(sUsableAlternatesSpecified)
        End If

        Return boFileWritten
    End Function
#End Region

#Region "Disable Form GUI Controls as Appropriate in the Event of No Airports Left for an Area"
    ''' <summary>
    ''' One flag sets Select All, Apply, OK and Refresh together. The default False disables them
    ''' when there are no airports, and True enables them.
    ''' </summary>
    Public Sub NoApts_DisableCtrls(Optional ByVal boEnable As Boolean = False)
        With Me
            Dim boEnableAreaSpecificCtrls As Boolean = boEnable
            .btnSelectAll.Enabled = boEnableAreaSpecificCtrls
            .btnApply.Enabled = boEnableAreaSpecificCtrls
            .btnOK.Enabled = boEnableAreaSpecificCtrls
            .btnRefresh.Enabled = boEnableAreaSpecificCtrls
        End With
    End Sub
#End Region

#Region "Exit and About Menu Strip Bar Functionality"

    ''' <summary>
    ''' Exits the whole application, not just this form, so no DialogResult is set.
    ''' </summary>
    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        Application.Exit()
    End Sub

    Private Sub AboutEROPSAlternatesSpecifierToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutEROPSAlternatesSpecifierToolStripMenuItem.Click
        ShowAboutDialog()
    End Sub

    ''' <summary>
    ''' Shows the About box modally.
    ''' </summary>
    Public Sub ShowAboutDialog()
        Dim dlgAboutBox As New About
        dlgAboutBox.ShowDialog()
    End Sub

#End Region

End Class
