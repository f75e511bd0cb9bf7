' Maintains named ETOPS areas and the airports (IATA, ICAO, name) in each, with every database
' read and write going through a web service call whose completion handler updates the form.
' Loading runs as a chain: Load requests the area names, that handler binds ddlEROPSArea and
' requests the selected area's ICAO list, and a second request turns that list into rows bound to
' dgrApts. Adding, renaming or deleting an area sets c_boInitialLoadOfAreaNames and reloads the
' names, and the name and success flag left by that change are passed to the SpecifyApts form's
' label. Airports are validated by the service, added to the grid locally, and saved only by Apply
' or OK as one ">"-joined ICAO string. OK sets c_boCloseForm first so that the save handler closes
' the form. Any exception while starting a call shows a connection message and ends the
' application.
Imports System.Text
Imports System.ComponentModel
Imports SelnoTix.Foundation.ASWebServices
Imports SelnoTix.Foundation.ASWebServices.Interfaces
Imports SelnoTix.Legacy

''' <summary>
''' Dialog form whose fields carry state between each web service request and its completion
''' handler, since every handler runs later and reads what the starting method left behind.
''' </summary>
Public Class ManageEROPSAreas
    Inherits System.Windows.Forms.Form
#Region "Interface to access variables accessed from other exit code places in EROPS specifier program - specifically opening of 'AIRPORT DETAILS AND LAT/LONG AMENDMENTS' window from 'SpecifyApts' form (frmSpecifyApts) and possible subsequent database change transfer of value entered into NewAreaName_TB textbox back to SpecifyApts window"
    ''' <summary>
    ''' Credentials object obtained in Load and passed as the last argument to every web service
    ''' request made by this form.
    ''' </summary>
    Private c_User As ASInterfaces.UserInterfaces.IUser
    ''' <summary>
    ''' Filled from the current account's settings in Load, together with the password and name
    ''' fields below.
    ''' </summary>
    Private c_UserName As String
    Private c_sPW As String
    Private c_sPPSName As String
    ''' <summary>
    ''' Stays True while ddlEROPSArea is being rebound, so that the SelectedIndexChanged events
    ''' raised by binding do not each start an airport load. It is set False at the end of the names
    ''' completion handler and set True again before each reload that follows an add, rename or
    ''' delete.
    ''' </summary>
    Private c_boInitialLoadOfAreaNames As Boolean = True
    ''' <summary>
    ''' Last area the user picked. After a names reload with no new name to select, it is used to
    ''' reselect the same area.
    ''' </summary>
    Private c_sCurrentAreaName As String
#End Region
#Region "Airport code entry edit fields layout collapse credentials"
    'DIMs with form scope
    Private c_sAptEdit_Value_CellBeginEdit As String
    Private c_sAptEdit_Value_CellValidating As String
    ''' <summary>
    ''' The matching IATA, ICAO and name returned by a successful airport lookup are held here and
    ''' then passed to AddDataRow.
    ''' </summary>
    Private c_sAptEdit_MatchingIATA_forValidAptFieldEntry As String
    Private c_sAptEdit_MatchingICAO_forValidAptFieldEntry As String
    Private c_sAptEdit_MatchingName_forValidAptFieldEntry As String
    Private c_sValidateCellValue_Result As String
#End Region
#Region "Api code entry revert change credentials"
    Private c_boRevertCellChg As Boolean
    Private c_iClmnIdx_RevertCellChg As Integer
    Private c_iRowIdx_RevertCellChg As Integer
    Private c_sPreChgTxt_RevertCellChg As String
    Private c_sIATAFormatErrFeedback As String = "Invalid entry - IATA code must be 3 characters long and letters only."
#End Region
#Region "Airport ICAO code format feedback credentials"
    Private c_sICAOFormatErrFeedback As String = "Invalid entry - ICAO code must be 4 characters long and letters only."
#End Region
#Region "Remove possible revert to blank row and other validation issues with initial CellBeginEdit event when 'Tab' key is used"
    Private c_boInitialCellBeginEditEvt As Boolean = True
#End Region
#Region "Dealing with empty rows"
    Private c_boKillRow As Boolean = False
#End Region
#Region "DAta"
    ''' <summary>
    ''' Replaced on every names reload. Its first table, with an "AreaName" column, is the
    ''' DataSource of ddlEROPSArea and is the list that the duplicate-name check searches.
    ''' </summary>
    Private c_dsEROPSAreaNames As DataSet
    ''' <summary>
    ''' Its first table is bound to dgrApts. AddDataRow fills columns 0, 1 and 2 with IATA, ICAO and
    ''' name, so the table's columns must come in that order. It stays Nothing until airports are
    ''' first loaded or Initiate_c_dsEROPSAreaApts creates it.
    ''' </summary>
    Private c_dsEROPSAreaApts As DataSet
    ''' <summary>
    ''' Gives the grid an empty airport table. It is called when the first airport is added before
    ''' any airport table exists, so that AddDataRow has somewhere to put the row.
    ''' </summary>
    Public Sub Initiate_c_dsEROPSAreaApts()
        c_dsEROPSAreaApts = New DataSet()
        c_dsEROPSAreaApts.Tables.Add(Main.CreateDataTable(False, False, False))
    End Sub
#End Region
#Region "EROPS area change and apt update credentials and behaviour"
    ''' <summary>
    ''' Set by OK just before saving. The save completion handler closes the form only when this is
    ''' True and the save succeeded, and resets it after a failure so that a later Apply does not
    ''' close the form.
    ''' </summary>
    Private c_boCloseForm As Boolean
    ''' <summary>
    ''' ICAO of the grid's current row, plus the value it replaced. dgrApts_Sorted uses them to put
    ''' the cursor back on the same airport after a re-sort.
    ''' </summary>
    Private c_sCurrentAptICAO As String
    Private c_sPreviousAptICAO As String
#End Region
#Region "Centralized info feedback text for use when 'Could not connect to SELNOTIX Web Service - please check your PPS Control Panel proxy settings' message is issued"
    Private c_sWSConnectionErrMsg As String = "Could not connect to SELNOTIX Web Service - please check your PPS Control Panel proxy settings"
#End Region
#Region "Centralized info feedback text for use when SQL database returns no airports for selected ETOPS Area"
    Private c_sNoAreaAptsFoundMsg As String = "No airports found for ETOPS area"
#End Region
#Region "Centralized info feedback text for use when SQL database returns no ETOPS areas when starting Manage ETOPS Areas"
    Private c_sNoEROPSAreasFoundMsg As String = "No ETOPS areas found"
#End Region
#Region "Feedback text for use when there are no airports to save"
    Private c_sNoAptsToSaveMsg As String = "No airports to save for selected ETOPS area - use 'Cancel' button if you wish to exit ETOPS area management"
#End Region
#Region "Info to feed back to 'SpecifyApts' form if any change has been made with value entered into 'NewAreaName_TB'"
#Region "Value of attempted change in database"
    ''' <summary>
    ''' Name sent by the last add or rename request, or "" after a delete. After a successful change
    ''' it is copied to the SpecifyApts label, and the names handler selects it in the drop-down.
    ''' </summary>
    Private c_sNewAreaName_DBChangeAttemptValue As String = ""
#End Region
#Region "Flag to check whether the 'sNewAreaName_DBChangeAttemptValue' value was successfully changed in database"
    ''' <summary>
    ''' Set True by a completion handler only when its change succeeded. The names completion
    ''' handler reads it and resets it, so each success is acted on once.
    ''' </summary>
    Private c_boNewAreaName_DBChangeAttemptSuccessfullyCompleted As Boolean = False
#End Region
#End Region
#Region "Max number of airports allowed per ETOPS area - same as in 'SpecifyApts' form"
    ''' <summary>
    ''' Compared with dgrApts.Rows.Count in btnAddApt_ActionOf: with 100 rows already present the
    ''' add is refused, and with 99 it proceeds.
    ''' </summary>
    Private c_iMaxAptsPrArea As Short = 100 '* same value as set in "SpecifyApts" form
#End Region
    ''' <summary>
    ''' When not empty, this is written into ddlEROPSArea.Text at the end of every names load, not
    ''' only the first, so it can override the selection made by that load.
    ''' </summary>
    Public Property ActiveArea As String
#Region "Control state methods"
    ''' <summary>
    ''' The default False disables every control that needs an existing area; passing True enables
    ''' them. btnAddApt and btnAddNewArea are left to their text boxes' TextChanged handlers.
    ''' </summary>
    Public Sub NoAreas_DisableCtrls(Optional ByVal boEnable As Boolean = False)
#Region "Align disabled - enabled state of controls with the current state re any filled-in text (as correct as possible...)"
        btnDeleteArea.Enabled = boEnable
        txtNewAptIATAorICAO.Enabled = boEnable
        btnDeleteApt.Enabled = boEnable
        btnApply.Enabled = boEnable
        btnOK.Enabled = boEnable
#End Region
    End Sub
    ''' <summary>
    ''' A narrower version of NoAreas_DisableCtrls that covers only the controls needing at least
    ''' one airport in the grid.
    ''' </summary>
    Public Sub NoApts_DisableCtrls(Optional ByVal boEnable As Boolean = False)
        btnDeleteApt.Enabled = boEnable
        btnApply.Enabled = boEnable
        btnOK.Enabled = boEnable
    End Sub
#End Region
    Private Sub ManageEROPSAreas_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '* Hide the invisible 'btnDefault' button at the form by setting its width to 0
        btnDefault.Width = 0
        '* Store user credentials for later use by web service calls at this form
        c_User = PPS2CBSettings.GetCurrentUser()
        c_UserName = PPS2CBSettings.Username(PPS2CBSettings.GetCurrentAccount)
        c_sPW = PPS2CBSettings.Password(PPS2CBSettings.GetCurrentAccount)
        c_sPPSName = PPS2CBSettings.PPSName(PPS2CBSettings.GetCurrentAccount)
        ' The wait cursor and loading label stay on until the airports completion handler or the
        ' no-airports branch turns them off.
        dgrApts.UseWaitCursor = True
        lblLoadingData.Visible = True
        ' Lets the label paint before the synchronous connection test in
        ' asyncGetEROPSAreaNamesFromDB holds the UI thread.
        Application.DoEvents()
#Region "Load ETOPS area names drop down list"
        '* Retrieve area names from database and insert into c_dsEROPSAreaNames with asynchronous web service call
        '* Writes error msg to user and exits the application if connection fails
        asyncGetEROPSAreaNamesFromDB()
#End Region
    End Sub
#Region "ETOPS area selection code"
    ''' <summary>
    ''' Runs for both user selections and binding changes. The guard below limits airport loads to
    ''' selections made after the initial binding, and skips the empty text left when an area is
    ''' deleted.
    ''' </summary>
    Private Sub ddlEROPSArea_SelectedIndexChanged(ByVal sender As System.Object, _
                                                  ByVal e As System.EventArgs) Handles ddlEROPSArea.SelectedIndexChanged
        ClrAllFeedbackMsgsAndFormatting()
        '* Check for 'c_boInitialLoadOfAreaNames = False' to bypass this code at initial filling of 'ddlEROPSArea' drop down list
        '* ...and for 'ddlEROPSArea.Text = ""' to bypass the code if the user deletes an ETOPS area
        If c_boInitialLoadOfAreaNames = False AndAlso
            ddlEROPSArea.Text <> "" Then
            ' Remembered so that the next names reload can reselect it. The airport load itself
            ' reads ddlEROPSArea.Text instead.
            c_sCurrentAreaName = ddlEROPSArea.SelectedValue
            '* Call asynchronous web service retrieval of the airports of the selected ETOPS area
            asyncLoadEROPSAreaApts()
        End If
    End Sub
#End Region
#Region "ClrAllFeedbackMsgsAndFormatting() call at dgrApts_CellEnter method due to possible cell click to select his instead of clicking at the 'OK' button"
    ''' <summary>
    ''' Clears any red or green feedback as soon as a grid cell is entered, so an old message does
    ''' not look like the result of the new selection.
    ''' </summary>
    Private Sub dgrApts_CellEnter(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles dgrApts.CellEnter
        ClrAllFeedbackMsgsAndFormatting()
    End Sub
#End Region
    ''' <summary>
    ''' While a new area name is being typed, airport deletion is disabled. When the box is emptied,
    ''' deletion is enabled again only if the grid has a current row to delete.
    ''' </summary>
    Private Sub txtNewAreaName_TextChanged(sender As Object, e As EventArgs) Handles txtNewAreaName.TextChanged
        '* Make sure no state of any label feedback messages and text box text colors cause any wrong visual feedback
        ClrAllFeedbackMsgsAndFormatting()
        '* Handle change of state of drop down list, text box text and dependent button states
        If txtNewAreaName.Text <> "" Then
            btnAddNewArea.Enabled = True
            btnChangeName.Enabled = True
            btnDeleteApt.Enabled = False
        Else
            btnAddNewArea.Enabled = False
            btnChangeName.Enabled = False
            btnDeleteApt.Enabled = dgrApts.CurrentRow IsNot Nothing
        End If
    End Sub
    ''' <summary>
    ''' Enables the add button only for 3 or 4 characters, the lengths of an IATA or ICAO code:
    ''' "LHR" and "EGLL" enable it, "EGLLX" does not.
    ''' </summary>
    Private Sub txtNewAptIATAorICAO_TextChanged(sender As Object, e As EventArgs) Handles txtNewAptIATAorICAO.TextChanged
        '* Enable 'btnAddApt' (btn must also be set as default to be triggered by 'Enter'/'Return' key press)
        If txtNewAptIATAorICAO.Text <> "" And (Len(txtNewAptIATAorICAO.Text) = 3 Or Len(txtNewAptIATAorICAO.Text) = 4) Then
            btnAddApt.Enabled = True
        Else
            btnAddApt.Enabled = False
        End If
    End Sub
#Region "ETOPS area loading transactions"
#Region "Retrieve EROPS area names from SQL database and write to c_dsEROPSAreaNames"
    ''' <summary>
    ''' Every request in this form follows the same pattern. A synchronous TestConnect must echo
    ''' "test" back, and only then is the completion handler attached and the asynchronous call
    ''' started. If the echo differs, nothing further happens and the info label stays as set here.
    ''' </summary>
    Public Sub asyncGetEROPSAreaNamesFromDB()
        DisplayInfoLabel("Loading ETOPS area names from database - please wait...")
        '* SQL DB access
        Using oWS As IEROPSAltsSpecifierService = WebServiceFactoryFacade.GetEROPSAltsSpecifierService()
            Try
                If oWS.TestConnect("test") = "test" Then
                    AddHandler oWS.Client.GetEROPSAreaNamesFromDBCompleted, AddressOf oWS_GetEROPSAreaNamesFromDBCompleted
                    oWS.GetEROPSAreaNamesFromDBAsync(False, c_User)
                End If
            Catch Ex As Exception
                Main.MsgConnectionViaInternetLost()
                Application.Exit()
            End Try
        End Using
    End Sub
    ''' <summary>
    ''' Runs when the names request finishes. A transport error or an unusable DataSet ends the
    ''' application through FailureLoadingEROPSAreas. Otherwise the table is bound, the selection is
    ''' chosen, and the airport load for that selection is started.
    ''' </summary>
    Public Sub oWS_GetEROPSAreaNamesFromDBCompleted(ByVal sender As Object, _
                                                   ByVal e As EROPSAltsSpecifierServiceReference.GetEROPSAreaNamesFromDBCompletedEventArgs)
        '* Login credentials check
        If e.Error IsNot Nothing Then
            FailureLoadingEROPSAreas()
            Exit Sub
        End If
        Main.CheckForWSUserCredentialsRejectionInfo_DS(e.Result)
        c_dsEROPSAreaNames = e.Result
        '* Format ETOPS area name drop down list
#Region "Cover possible number of exceptions cases..."
        ' The result, its first table and its row collection must all exist before the row count
        ' can be read.
        If c_dsEROPSAreaNames Is Nothing OrElse
            c_dsEROPSAreaNames.Tables(0) Is Nothing OrElse
            c_dsEROPSAreaNames.Tables(0).Rows Is Nothing Then
            FailureLoadingEROPSAreas()
            Exit Sub
        End If
        ' With no areas, the name box gets focus and area-dependent controls are disabled. The
        ' empty table is still bound, so the drop-down shows nothing and no airport load is
        ' started.
        If c_dsEROPSAreaNames.Tables(0).Rows.Count = 0 Then
            DisplayInfoLabel(c_sNoEROPSAreasFoundMsg)
            FocusAndSelect(txtNewAreaName)
            '* Align disabled - enabled state of controls with the current blank state of 'txtNewAreaName.Text'
            NoAreas_DisableCtrls(False)
            dgrApts.UseWaitCursor = False
            '* This line of code is needed if the 'asyncGetEROPSAreaNamesFromDB()' call is issued after ANY database change to recover from other users possibly removing the last EROPS area and thus cause the last change by this user to be lost OR based on this user's changes when a screen feedback of any changes done by this user is needed
            If c_boNewAreaName_DBChangeAttemptSuccessfullyCompleted = True Then
                SpecifyApts.lblManageEROPSAreas_AreaNameChange_ValueOfAnyLastChange.Text = c_sNewAreaName_DBChangeAttemptValue
            End If
            c_boNewAreaName_DBChangeAttemptSuccessfullyCompleted = False
            With ddlEROPSArea
                Try
                    .DataSource = c_dsEROPSAreaNames.Tables(0)
                    .DisplayMember = "AreaName"
                    .ValueMember = "AreaName"
                Catch ex As Exception
                    FailureLoadingEROPSAreas()
                End Try
            End With
        Else
            '* Align disabled - enabled state of controls with the current blank state of 'txtNewAreaName.Text'
            Dim boEnable As Boolean = True
            ' Areas exist, so the area-dependent controls are enabled before binding.
            NoAreas_DisableCtrls(boEnable)
            With ddlEROPSArea
                Try
                    .DataSource = c_dsEROPSAreaNames.Tables(0)
                    .DisplayMember = "AreaName"
                    .ValueMember = "AreaName"
                    '* Choose the most recently added ETOPS area name in the list if the list was updated with a change in the database
                    If c_boNewAreaName_DBChangeAttemptSuccessfullyCompleted = True Then
                        c_boNewAreaName_DBChangeAttemptSuccessfullyCompleted = False
                        SpecifyApts.lblManageEROPSAreas_AreaNameChange_ValueOfAnyLastChange.Text = c_sNewAreaName_DBChangeAttemptValue
                        '* Specifically the search in the below 'If' statement for 'sNewAreaName_DBChangeAttemptValue' match is done for...
                        '*... dealing with adding of new area name or changing an existing area name,...
                        '*... to make sure that the new/changed entry still exists or has been deleted by another user by the time...
                        '*... that a method partly or fully calling this method trns out to be finished running.
                        If c_sNewAreaName_DBChangeAttemptValue <> "" And c_dsEROPSAreaNames.Tables(0).Select("AreaName='" & c_sNewAreaName_DBChangeAttemptValue & "'").Length > 0 Then
                            .SelectedValue = c_sNewAreaName_DBChangeAttemptValue
                            '* Set current area name DIM variable to display same area name as displays in the drop down list when this form displays after changing an ETOPS area name in the db
                            c_sCurrentAreaName = c_sNewAreaName_DBChangeAttemptValue
                        End If
                    ElseIf c_sCurrentAreaName <> "" Then
                        .SelectedValue = c_sCurrentAreaName
                    End If
                Catch ex As Exception
                    FailureLoadingEROPSAreas()
                End Try
            End With
            ' Starts the two-step airport load for whatever area the drop-down now shows.
            asyncLoadEROPSAreaApts()
        End If
#End Region
        ' Cleared only after binding and selection are complete, so that from now on each user
        ' selection in the drop-down loads that area's airports.
        c_boInitialLoadOfAreaNames = False
        If Len(ActiveArea) > 0 Then
            ddlEROPSArea.Text = ActiveArea
        End If
    End Sub
    ''' <summary>
    ''' Shows a fatal error and ends the application; every failed names load comes here.
    ''' </summary>
    Public Sub FailureLoadingEROPSAreas()
        MessageBox.Show("Failure loading ETOPS area names." & vbCrLf &
                        "Please use 'OK' button to close the PPS ETOPS Alternates Specifier.",
                        "Unexpected Error - PPS ETOPS Alternates Specifier", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Application.Exit()
    End Sub
#End Region
#Region "Retrieve EROPS area airport ICAOs from SQL database and call for secondary asynchronous web service call"
    '* 'boSetFirstRowAsCurrent' variable meant to tell whether the 'c_dsEROPSAreaApts' DataSet should be set to show the first record as the 'Current Record' at the 'EROPS Area Management window'.
    Public Sub asyncLoadEROPSAreaApts(Optional ByVal boSetFirstRowAsCurrent As Boolean = False)
        ' Loads by the drop-down's visible text. The chain continues in
        ' asyncGetEROPSAreaAptICAOsFromDB and then in asyncLoadAreaAptsCodesAndNames.
        asyncGetEROPSAreaAptICAOsFromDB(ddlEROPSArea.Text)
    End Sub
    ''' <summary>
    ''' First of two requests for an area's airports: the service returns the area's ICAO codes as
    ''' one delimited string, for the given area name.
    ''' </summary>
    Public Sub asyncGetEROPSAreaAptICAOsFromDB(ByVal sTheArea As String)
        DisplayInfoLabel("Loading ETOPS area airport ICAO codes from database - please wait...")
        '* SQL DB access 
        Using oWS As IEROPSAltsSpecifierService = WebServiceFactoryFacade.GetEROPSAltsSpecifierService()
            Try
                If oWS.TestConnect("test") = "test" Then
                    AddHandler oWS.Client.GetEROPSAreaAptICAOsFromDBCompleted, AddressOf oWS_GetEROPSAreaAptICAOsFromDBCompleted
                    oWS.GetEROPSAreaAptICAOsFromDBAsync(sTheArea, c_User)
                End If
            Catch Ex As Exception
                Main.MsgConnectionViaInternetLost()
                Application.Exit()
            End Try
        End Using
    End Sub
    Public Sub oWS_GetEROPSAreaAptICAOsFromDBCompleted(ByVal sender As Object,
                                                       ByVal e As EROPSAltsSpecifierServiceReference.GetEROPSAreaAptICAOsFromDBCompletedEventArgs)
        '* Login credentials check
        Main.CheckForWSUserCredentialsRejectionInfo_Str(e.Result)
        ' One ICAO code is 4 characters, so a result of 3 or fewer (including "" or Nothing, whose
        ' Len is 0) means the area has no airports. For example, "EGLL" goes on to the name lookup
        ' and "" takes the no-airports branch.
        Dim sEROPSAreaAptICAOsDelimited As String = e.Result
        '* Select method for DS assignment from database
        If Len(sEROPSAreaAptICAOsDelimited) > 3 Then
            ' Start to load the airport codes and names asynchronously
            asyncLoadAreaAptsCodesAndNames(sEROPSAreaAptICAOsDelimited)
        Else
            '* Check carefully for c_dsEROPSAreaApts possibly being "Nothing"...
            If c_dsEROPSAreaApts IsNot Nothing Then
                '* Clear any airports of the previously selected area
                c_dsEROPSAreaApts.Clear()
            End If
            ' ..."Align disabled - enabled state of controls with the new state of no airports in the selected area
            NoApts_DisableCtrls(False)
            ' The no-airports path never reaches the airports completion handler, so the cursor,
            ' loading label and status message are reset here instead.
            dgrApts.UseWaitCursor = False
            lblLoadingData.Visible = False
            DisplayInfoLabel(c_sNoAreaAptsFoundMsg)
            Application.DoEvents()
        End If
    End Sub
#End Region
#Region "Retrieve EROPS areas airport names and IATA codes from SQL database and write to c_dsEROPSAreaApts"
    ''' <summary>
    ''' Second request: resolves the delimited ICAO list into a DataSet of codes and names.
    ''' boForm_SpecifyApts is passed on to the service unchanged. Strings of 3 or fewer characters
    ''' start no request.
    ''' </summary>
    Public Sub asyncLoadAreaAptsCodesAndNames(ByVal sEROPSAreaAptICAOsDelimited As String, _
                                              Optional ByVal boForm_SpecifyApts As Boolean = False)
        If Len(sEROPSAreaAptICAOsDelimited) > 3 Then
            DisplayInfoLabel("Loading area airports from database - please wait...")
            '* SQL DB access
            Using oWS As IEROPSAltsSpecifierService = WebServiceFactoryFacade.GetEROPSAltsSpecifierService()
                Try
                    If oWS.TestConnect("test") = "test" Then
                        AddHandler oWS.Client.LoadAreaAptsCodesAndNamesCompleted, AddressOf oWS_LoadAreaAptsCodesAndNamesCompleted
                        oWS.LoadAreaAptsCodesAndNamesAsync(sEROPSAreaAptICAOsDelimited, boForm_SpecifyApts, c_User)
                    End If
                Catch Ex As Exception
                    Main.MsgConnectionViaInternetLost()
                    Application.Exit()
                End Try
            End Using
        End If
    End Sub
    Public Sub oWS_LoadAreaAptsCodesAndNamesCompleted(ByVal sender As Object,
                                                      ByVal e As EROPSAltsSpecifierServiceReference.LoadAreaAptsCodesAndNamesCompletedEventArgs)
        '* Login credentials check
        Main.CheckForWSUserCredentialsRejectionInfo_DS(e.Result)
        ' The new DataSet replaces the previous area's one, and the grid is rebound to its first
        ' table.
        c_dsEROPSAreaApts = e.Result
        DisplayInfoLabel("Airports for area were loaded.")
        dgrApts.DataSource = c_dsEROPSAreaApts.Tables(0)
        '* Sort the grid - by the 'ICAO' column unless a column is already sorted
        UpdateSortClmn("")
        '* Set the column widths of the grid
        ModifyLayoutOfDataGridView()
        dgrApts.UseWaitCursor = False
        lblLoadingData.Visible = False
        Application.DoEvents()
        Dim o As String = dgrApts.Columns(0).Name.ToString
        '* Set the internal 'Current Airport ICAO' to the ICAO of the current row
        If c_sCurrentAptICAO = "" And dgrApts.CurrentCell IsNot Nothing Then
            c_sCurrentAptICAO = dgrApts.CurrentRow.Cells("ICAO").Value
        End If
        '# Align disabled - enabled state of controls with the new state of combo box drop-down list selection
        NoApts_DisableCtrls(True)
    End Sub
#End Region
#End Region
#Region "ETOPS area database change methods"
#Region "Add new ETOPS area name to database"
#Region "First call database change method"
    '* Asynchronous web service call - the completion handler checks the returned value
    Public Sub asyncInsertAreaNameInDB(ByVal sNewAreaName As String)
        DisplayInfoLabel("Writing area name to database - please wait...")
        ' The attempted name is stored and the success flag is cleared before the request. That
        ' way the insert's completion handler is the only thing that can mark the change as
        ' successful, and the names handler can then select this name.
        c_sNewAreaName_DBChangeAttemptValue = sNewAreaName
        c_boNewAreaName_DBChangeAttemptSuccessfullyCompleted = False
        '* SQL DB access
        Using oWS As IEROPSAltsSpecifierService = WebServiceFactoryFacade.GetEROPSAltsSpecifierService()
            Try
                If oWS.TestConnect("test") = "test" Then
                    AddHandler oWS.Client.InsertAreaNameInDBCompleted, AddressOf oWS_InsertAreaNameInDBCompleted
                    oWS.InsertAreaNameInDBAsync(sNewAreaName, c_User)
                End If
            Catch Ex As Exception
                Main.MsgConnectionViaInternetLost()
                Application.Exit()
            End Try
        End Using
    End Sub
#End Region
#Region "Second call new EROPS area name insertion name 'Add New EROPS Area Name' feedback"
    ''' <summary>
    ''' Any result other than 1, including 0, is reported as a failure along with the returned
    ''' number.
    ''' </summary>
    Public Sub oWS_InsertAreaNameInDBCompleted(ByVal sender As Object,
                                           ByVal e As EROPSAltsSpecifierServiceReference.InsertAreaNameInDBCompletedEventArgs)
        '* Login credentials check
        Main.CheckForWSUserCredentialsRejectionInfo_Int(e.Result)
        Dim iNewEROPSAreaReturned As Integer = e.Result
        If iNewEROPSAreaReturned = 1 Then
            'Form - related changes
            txtNewAreaName.Text = ""
            DisplayInfoLabel("Area name added to database.")
            c_boNewAreaName_DBChangeAttemptSuccessfullyCompleted = True
            '* Set 'c_boInitialLoadOfAreaNames' flag to align it with the behaviour at the initial loading of the 'ManageEROPSAreas_Form_Load' method
            c_boInitialLoadOfAreaNames = True
            asyncGetEROPSAreaNamesFromDB()
        Else
            DisplayErrorLabel("Could not write new area name to database (SQL return value='" & e.Result & "')")
        End If
    End Sub
#End Region
#End Region
#Region "User asked change of the name of a previously existing EROPS area"
#Region "First call database change method"
    '* Asynchronous web service call - the completion handler checks the returned value
    Public Sub asyncUpdateAreaNameInDB(ByVal sOldAreaName As String,
                                       ByVal sNewAreaName As String)
        DisplayInfoLabel("Updating area name in database - please wait...")
        ' Records the target name so that after the reload the renamed area is selected and passed
        ' to SpecifyApts.
        c_sNewAreaName_DBChangeAttemptValue = sNewAreaName
        c_boNewAreaName_DBChangeAttemptSuccessfullyCompleted = False
        '* SQL DB access
        Using oWS As IEROPSAltsSpecifierService = WebServiceFactoryFacade.GetEROPSAltsSpecifierService()
            Try
                If oWS.TestConnect("test") = "test" Then
                    AddHandler oWS.Client.UpdateAreaNameInDBCompleted, AddressOf oWS_UpdateAreaNameInDBCompleted
                    oWS.UpdateAreaNameInDBAsync(sOldAreaName, sNewAreaName, c_User)
                End If
            Catch Ex As Exception
                Main.MsgConnectionViaInternetLost()
                Application.Exit()
            End Try
        End Using
    End Sub
#End Region
#Region "Second call change of name of previously existing EROPS area name 'Change ETOPS Area Name' feedback"
    ''' <summary>
    ''' A result above 0 is a success, 0 means the old name was not found, and a negative value
    ''' means the update failed.
    ''' </summary>
    Public Sub oWS_UpdateAreaNameInDBCompleted(ByVal sender As Object,
                                               ByVal e As EROPSAltsSpecifierServiceReference.UpdateAreaNameInDBCompletedEventArgs)
        '* Login credentials check
        Main.CheckForWSUserCredentialsRejectionInfo_Int(e.Result)
        Dim oEROPSAreaChgReturn As Object = e.Result
        If oEROPSAreaChgReturn > 0 Then
            '* Form - related changes
            txtNewAreaName.Text = ""
            DisplayInfoLabel("Area name updated in database.")
            c_boNewAreaName_DBChangeAttemptSuccessfullyCompleted = True
            '* Set 'c_boInitialLoadOfAreaNames' flag to align it with the behaviour at the initial loading of the 'ManageEROPSAreas_Form_Load' method
            c_boInitialLoadOfAreaNames = True
            '* Reload the area names so that the changed area name gets selected
            asyncGetEROPSAreaNamesFromDB()
        ElseIf oEROPSAreaChgReturn = 0 Then
            DisplayErrorLabel("Area name not found in database (possibly deleted by other user)")
        Else
            DisplayErrorLabel("Could not change area name in database")
        End If
    End Sub
#End Region
#End Region
#Region "User asked for delation of an existing ETOPS area"
#Region "First call database change method"
    '* Asynchronous web service call - the completion handler checks the returned value
    Public Sub asyncDeleteAreaNameInDB(ByVal sAreaName As String)
        ' Deletes the area named in the drop-down; the outcome is handled in
        ' oWS_DeleteAreaNameInDBCompleted.
        DisplayInfoLabel("Deleting area name from database - please wait...")
        '* SQL DB access
        Using oWS As IEROPSAltsSpecifierService = WebServiceFactoryFacade.GetEROPSAltsSpecifierService()
            Try
                If oWS.TestConnect("test") = "test" Then
                    AddHandler oWS.Client.DeleteAreaNameInDBCompleted, AddressOf oWS_DeleteAreaNameInDBCompleted
                    oWS.DeleteAreaNameInDBAsync(sAreaName, c_User)
                End If
            Catch Ex As Exception
                Main.MsgConnectionViaInternetLost()
                Application.Exit()
            End Try
        End Using
    End Sub
#End Region
#Region "Second call delation of an existing ETOPS area 'Delete ETOPS Area Name' feedback"
    ''' <summary>
    ''' Uses the same result convention as the rename: above 0 deleted, 0 not found, negative
    ''' failed.
    ''' </summary>
    Public Sub oWS_DeleteAreaNameInDBCompleted(ByVal sender As Object,
                                               ByVal e As EROPSAltsSpecifierServiceReference.DeleteAreaNameInDBCompletedEventArgs)
        '* Login credentials check
        Main.CheckForWSUserCredentialsRejectionInfo_Int(e.Result)
        Dim iEROPSAreaChgReturn As Integer = e.Result

        If iEROPSAreaChgReturn > 0 Then
            DisplayInfoLabel("Area name deleted from database.")

            '* Clear the 'c_dsEROPSAreaApts' DataSet and call the Sub that aligns controls with that eventuality
            If c_dsEROPSAreaApts IsNot Nothing Then
                ' The deleted area's airports are removed from the grid at once, and the
                ' airport-dependent buttons are disabled until the reload selects another area.
                c_dsEROPSAreaApts.Clear()
            End If
            NoApts_DisableCtrls()


            '* Form - related changes
            c_sNewAreaName_DBChangeAttemptValue = ""  ' ... 'attempt value' concept exists with this management window to be directly usable by the 'SpecifyApts' form...
            ' Marks the delete as successful so that the names handler updates the SpecifyApts
            ' label.
            c_boNewAreaName_DBChangeAttemptSuccessfullyCompleted = True
            '* Set 'c_boInitialLoadOfAreaNames' flag to align it with the behaviour at the initial loading of the 'ManageEROPSAreas_Form_Load' method
            c_boInitialLoadOfAreaNames = True
            '* Secondary asynchronous web service call to reload the area names
            asyncGetEROPSAreaNamesFromDB()

        ElseIf iEROPSAreaChgReturn = 0 Then
            DisplayErrorLabel("Area name not found in database (possibly deleted by other user)")
        Else
            DisplayErrorLabel("Could not delete area name in database")
        End If
    End Sub
#End Region
#End Region
#Region "ETOPS area apt database change methods"
#Region "ETOPS area alternate airport IATA and ICAO codes and names database UPSERT/INSERT"
#Region "First cal ETOPS area airports database change method"
    Public Sub asyncUpdateAreaAptsInDB(ByVal sAptICAOsDelimited As String)
        ' The area is read from the drop-down when the save starts, and the full delimited ICAO
        ' list from the grid is sent with it.
        Dim sEROPSAreaForDBChanges As String = ddlEROPSArea.SelectedValue

        DisplayInfoLabel("Updating area name airports in database - please wait...")
        '* SQL DB access
        Using oWS As IEROPSAltsSpecifierService = WebServiceFactoryFacade.GetEROPSAltsSpecifierService()
            Try
                If oWS.TestConnect("test") = "test" Then
                    AddHandler oWS.Client.UpdateAreaNameAptsInDBCompleted, AddressOf oWS_UpdateAreaNameAptsInDBCompleted
                    oWS.UpdateAreaNameAptsInDBAsync(sEROPSAreaForDBChanges, sAptICAOsDelimited, c_User)
                End If
            Catch Ex As Exception
                Main.MsgConnectionViaInternetLost()
                Application.Exit()
            End Try
        End Using
    End Sub
#End Region
#Region "Second call ETOPS area alternate airports IATA and ICAO codes and names database change 'Apply ETOPS Area Aieports' feedback"
    Public Sub oWS_UpdateAreaNameAptsInDBCompleted(ByVal sender As Object,
                                               ByVal e As EROPSAltsSpecifierServiceReference.UpdateAreaNameAptsInDBCompletedEventArgs)
        '* Login credentials check
        Main.CheckForWSUserCredentialsRejectionInfo_Int(e.Result)
        ' Any result of 0 or more counts as success; only a negative value is reported as an
        ' error.
        If e.Result > -1 Then
            '* Inform the SpecifyApts screen of the change variable value it needs to display
            SpecifyApts.lblManageEROPSAreas_AreaNameChange_ValueOfAnyLastChange.Text = c_sNewAreaName_DBChangeAttemptValue
            If c_boCloseForm = False Then
                DisplayInfoLabel("Airports for area were updated in database.")
                c_boCloseForm = False
            Else
                ' The OK path ends here: the form closes only after the save has succeeded.
                Me.Close()
            End If
        Else
            DisplayErrorLabel("Could not update area name airports in database (SQL return value='" & e.Result & "')")
            c_boCloseForm = False
        End If
    End Sub
#End Region
#End Region
#End Region
#Region "Airport code validation and lookup"
    ''' <summary>
    ''' Asks the service to validate a 3- or 4-character code and return the airport's IATA, ICAO
    ''' and name. The result is handled in
    ''' oWS_AptCodeValidationAndLookupCompleted_btnAddApt_ActionOf.
    ''' </summary>
    Public Sub asyncAptCodeValidationAndLookup_btnAddApt_ActionOf(ByVal sAptICAOorIATA As String)
        DisplayInfoLabel("Validating airport code - please wait...")
        Using oWS As IEROPSAltsSpecifierService = WebServiceFactoryFacade.GetEROPSAltsSpecifierService()
            Try
                If oWS.TestConnect("test") = "test" Then
                    AddHandler oWS.Client.AptCodeValidationAndLookupCompleted, AddressOf oWS_AptCodeValidationAndLookupCompleted_btnAddApt_ActionOf
                    oWS.AptCodeValidationAndLookupAsync(sAptICAOorIATA, c_User)
                End If
            Catch Ex As Exception
                Main.MsgConnectionViaInternetLost()
                Application.Exit()
            End Try
        End Using
    End Sub
    Public Sub oWS_AptCodeValidationAndLookupCompleted_btnAddApt_ActionOf(ByVal sender As Object,
                                          ByVal e As EROPSAltsSpecifierServiceReference.AptCodeValidationAndLookupCompletedEventArgs)
        '* Login credentials check
        Main.CheckForWSUserCredentialsRejectionInfo_DS(e.Result)
        Dim oDS As DataSet = e.Result
        ' If no airport table exists yet, an empty one is created, bound and laid out so that the
        ' new row can be shown.
        If c_dsEROPSAreaApts Is Nothing Then
            Initiate_c_dsEROPSAreaApts()
            dgrApts.DataSource = c_dsEROPSAreaApts.Tables(0)
            ModifyLayoutOfDataGridView()
        End If
        ' Clears the "please wait" text; each outcome below reports through message boxes or by
        ' refocusing the code box.
        DisplayInfoLabel("")
        If oDS Is Nothing Then
            Main.MsgWSValidationOfCodeForAptToAddFailed()
            FocusAndSelect(txtNewAptIATAorICAO)
        Else
            If oDS.Tables.Count > 0 Then
                Dim oDT As DataTable = oDS.Tables(0)
                If oDT.Rows IsNot Nothing Then
                    ' One row means the code was not recognised: its first cell says which kind
                    ' ("ICAO code" or "IATA code"). Two rows mean success: row 0 holds the airport
                    ' and row 1's first cell says which kind of code was entered. Any other count
                    ' is a generic failure.
                    Select Case oDT.Rows.Count
                        Case 1
                            Dim sMirrorErrID As String = oDT.Rows(0).Item(0).ToString
                            Select Case sMirrorErrID
                                Case "ICAO code"
                                    Main.MsgWSUnrecognizedICAOCode()
                                Case "IATA code"
                                    Main.MsgWSUnrecognizedIATACode()
                                Case Else
                                    Main.MsgWSValidationOfCodeForAptToAddFailed()
                            End Select
                            FocusAndSelect(txtNewAptIATAorICAO)
                        Case 2
                            Dim sApt_Code As String = ""
                            ' For example, entering "LHR" gives row 1 the value "IATA code", so
                            ' the IATA comes from row 0 and the ICAO and name are looked up from
                            ' the same row. If row 1 holds neither expected string, no row is
                            ' added and no message is shown.
                            Dim sApt_CodeType As String = oDT.Rows(1).Item(0).ToString

                            Select Case sApt_CodeType
                                Case "ICAO code"
                                    sApt_Code = oDT.Rows(0).Item("ICAO")
                                    c_sAptEdit_MatchingIATA_forValidAptFieldEntry = oDT.Rows(0).Item("IATA")
                                    c_sAptEdit_MatchingName_forValidAptFieldEntry = oDT.Rows(0).Item("Name")
                                    '* Check for and deal with duplicate entry in current ETOPS area
                                    If AptAlreadyPartOfArea_Chk(sApt_Code) = False Then
                                        ' AddDataRow expects IATA, ICAO and name in that order,
                                        ' which is why the ICAO case passes the matching IATA
                                        ' first.
                                        AddDataRow(c_sAptEdit_MatchingIATA_forValidAptFieldEntry, _
                                            sApt_Code, _
                                            c_sAptEdit_MatchingName_forValidAptFieldEntry)
                                        txtNewAptIATAorICAO.Text = ""
                                        ' ... "Align disabled - enabled state of controls with the new state of apts present as datarows in dgrApts
                                        NoApts_DisableCtrls(True)
                                    Else
                                        FocusAndSelect(txtNewAptIATAorICAO)
                                    End If
                                Case "IATA code"
                                    sApt_Code = oDT.Rows(0).Item("IATA")
                                    c_sAptEdit_MatchingICAO_forValidAptFieldEntry = oDT.Rows(0).Item("ICAO")
                                    c_sAptEdit_MatchingName_forValidAptFieldEntry = oDT.Rows(0).Item("Name")
                                    '* Check for and deal with duplicate entry in current ETOPS area
                                    If AptAlreadyPartOfArea_Chk(sApt_Code) = False Then
                                        AddDataRow(sApt_Code, _
                                            c_sAptEdit_MatchingICAO_forValidAptFieldEntry, _
                                            c_sAptEdit_MatchingName_forValidAptFieldEntry)
                                        txtNewAptIATAorICAO.Text = ""
                                        ' ... "Align disabled - enabled state of controls with the new state of apts present as datarows in dgrApts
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
#Region "Button Delete and Add new Area name button code"
    ''' <summary>
    ''' Hidden, zero-width button that sends Enter to the add action of whichever text box has
    ''' focus; with neither box focused it does nothing.
    ''' </summary>
    Private Sub btnDefault_Click(sender As Object, e As EventArgs) Handles btnDefault.Click
        If txtNewAreaName.Focused = True Then
            btnAddNewArea_ActionOf()
        End If
        If txtNewAptIATAorICAO.Focused = True Then
            btnAddApt_ActionOf()
        End If
    End Sub
    Private Sub btnAddNewArea_Click(sender As Object, e As EventArgs) Handles btnAddNewArea.Click
        btnAddNewArea_ActionOf()
    End Sub
    ''' <summary>
    ''' Checks run in order: the name is not empty, it uses only allowed characters, and it does not
    ''' already exist (compared case-insensitively, so "north" is refused when "North" exists). Only
    ''' then is the insert request sent.
    ''' </summary>
    Public Sub btnAddNewArea_ActionOf()
        If txtNewAreaName.Text <> "" Then
            If ValidateTextBoxEntry(txtNewAreaName) = True Then
                If AreaNameContainedInAreasDropDownList_Chk(txtNewAreaName.Text) = False Then
                    asyncInsertAreaNameInDB(txtNewAreaName.Text)
                Else
                    With Me
                        .DisplayErrorLabel("The name entered as new name already exists")
                        .lblNewAreaName.ForeColor = Color.Red
                        .FocusAndSelect(.txtNewAreaName)
                    End With
                End If
            Else
                txtNewAreaName_DisplayInvalidationInfo()
            End If
        Else
            With Me
                .DisplayErrorLabel("Please enter new airport name before using 'Add Apt' button")
                .lblNewAreaName.ForeColor = Color.Red
                .FocusAndSelect(.txtNewAreaName)
            End With
        End If
    End Sub
    ''' <summary>
    ''' The new name must differ from the selected one ignoring case ("NORTH" against "North" is
    ''' refused) and must pass the character check. The user must then confirm; Cancel sends
    ''' nothing.
    ''' </summary>
    Private Sub btnChangeName_Click(sender As Object, e As EventArgs) Handles btnChangeName.Click
        If txtNewAreaName.Text <> "" Then
            If UCase(txtNewAreaName.Text) <> UCase(ddlEROPSArea.Text) Then
                If ValidateTextBoxEntry(txtNewAreaName) = True Then
                    If MessageBox.Show("Confirm name change for selected area?", _
                        "Confirm Area Name Change", _
                        MessageBoxButtons.OKCancel) <> System.Windows.Forms.DialogResult.Cancel Then
                        asyncUpdateAreaNameInDB(ddlEROPSArea.Text, txtNewAreaName.Text)
                    End If
                Else
                    txtNewAreaName_DisplayInvalidationInfo()
                End If
            Else
                With Me
                    .DisplayErrorLabel("Please enter a new name different from current name")
                    .lblNewAreaName.ForeColor = Color.Red
                    .FocusAndSelect(.txtNewAreaName)
                End With
            End If
        Else
            With Me
                .DisplayErrorLabel("Please enter new area name before using 'Change Name' button")
                .lblNewAreaName.ForeColor = Color.Red
                .txtNewAreaName.Focus()
            End With
        End If
    End Sub
    Private Sub btnDeleteArea_Click(sender As Object, e As EventArgs) Handles btnDeleteArea.Click
        ' The message shows SelectedValue, while the delete request uses the drop-down's Text.
        If MessageBox.Show("Confirm deletion of the selected ETOPS area '" & ddlEROPSArea.SelectedValue & "' ?", _
                            "Confirm ETOPS Area Deletion", _
                            MessageBoxButtons.OKCancel) <> System.Windows.Forms.DialogResult.Cancel Then
            asyncDeleteAreaNameInDB(ddlEROPSArea.Text)
        End If
    End Sub
#End Region
#Region "AddApt IATA or ICAO activation/deactivation rules"
    Private Sub btnAddApt_Click(sender As Object, e As EventArgs) Handles btnAddApt.Click
        btnAddApt_ActionOf()
    End Sub
    ''' <summary>
    ''' Checks run in this order: room left under the per-area limit, an area is selected, the code
    ''' has 3 or 4 characters, the airport is not already listed, and the characters are acceptable.
    ''' Only then does the service lookup start.
    ''' </summary>
    Public Sub btnAddApt_ActionOf()
        '* Check that max nunmber of airport allowed per ETOPS area is not exceeeded if an (non-cancel) airport entry is done
        If dgrApts.Rows.Count >= c_iMaxAptsPrArea Then
            MessageBox.Show("Max " & CStr(c_iMaxAptsPrArea) & " airports can be added per ETOPS area.", _
                            "Max Number of Airports Per ETOPS Area Exceeded", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            If ddlEROPSArea.SelectedValue = "" Then
                MessageBox.Show("Please first add an ETOPS area to add the airport to.",
                                "No ETOPS Area", MessageBoxButtons.OK, MessageBoxIcon.Information)
                FocusAndSelect(txtNewAreaName)
            Else
                ' Upper-cased so that the local duplicate check and the service lookup see "lhr"
                ' and "LHR" alike.
                Dim sApt_IATAorICAO As String = UCase(txtNewAptIATAorICAO.Text)
                If sApt_IATAorICAO <> "" And (Len(sApt_IATAorICAO) = 3 Or Len(sApt_IATAorICAO) = 4) Then
                    ' Check if the airport is already part of the area ...
                    If AptAlreadyPartOfArea_Chk(sApt_IATAorICAO) = True Then
                        MessageBox.Show("The area already contains the airport.", _
                                        "Area Already Contains Airport", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Else
                        ' A True result leads to the service lookup; False shows a character error
                        ' chosen by the code's length.
                        If Main.CheckForInvalidAptCodeChars(sApt_IATAorICAO) = True Then
                            asyncAptCodeValidationAndLookup_btnAddApt_ActionOf(sApt_IATAorICAO)
                        Else
                            Select Case Len(sApt_IATAorICAO)
                                Case 3
                                    MessageBox.Show(My.Resources.ADD_AIRPORT_INVALID_IATA_CODE_CHARS, My.Resources.ADD_AIRPORT_INVALID_IATA_CODE_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Information)
                                Case 4
                                    MessageBox.Show(My.Resources.ADD_AIRPORT_INVALID_ICAO_CODE_CHARS, My.Resources.ADD_AIRPORT_INVALID_ICAO_CODE_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Information)
                                Case Else
                                    MessageBox.Show(My.Resources.ADD_AIRPORT_INVALID_IATA_OR_ICAO_CODE_CHARS, My.Resources.ADD_AIRPORT_INVALID_IATA_OR_ICAO_CODE_TITLE, MessageBoxButtons.OK, MessageBoxIcon.Information)
                            End Select
                            FocusAndSelect(txtNewAptIATAorICAO)
                        End If
                    End If
                Else
                    ' Replace strips the "&" access-key marker so that the button caption reads
                    ' normally in the message.
                    MessageBox.Show("Please enter valid IATA or ICAO code for the new airport before pressing Enter or using the '" & Replace(btnAddApt.Text, "&", "") & "' button.",
                                        "No IATA or ICAO Code Specified for Airport To Add", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    txtNewAptIATAorICAO.Select()
                End If
            End If
        End If
    End Sub
#End Region
#Region "btnDeleteApt button code"
    ''' <summary>
    ''' Removes the grid's current airport after confirmation. The row is found in the DataTable by
    ''' ICAO instead of by grid index, because sorting changes the grid's order but not the table's.
    ''' </summary>
    Private Sub btnDeleteApt_Click(ByVal sender As System.Object, _
                                ByVal e As System.EventArgs) Handles btnDeleteApt.Click
        If MessageBox.Show("Confirm removal of the selected airport '" & dgrApts.CurrentRow.Cells("Name").Value & "' ?", _
            "Confirm Airport Removal From ETOPS Area", _
            MessageBoxButtons.OKCancel) <> DialogResult.Cancel Then
            '* Find the row and only then remove it...
            Dim oFoundDataRows() As DataRow = Nothing
            Try
                oFoundDataRows = c_dsEROPSAreaApts.Tables(0).Select("ICAO='" & dgrApts.CurrentRow.Cells("ICAO").Value & "'")
            Catch ex As Exception

            End Try

            If oFoundDataRows IsNot Nothing Then
                ' Exactly one match is required; with no match, or with a failed filter (which
                ' leaves the array Nothing), nothing is removed.
                If oFoundDataRows.Length = 1 Then
                    Dim oFoundDataRow As DataRow = oFoundDataRows.GetValue(0)
                    ' Rows.Remove takes the row out of the table completely, so it never appears
                    ' in DelimitedStringOfAptICAOsForArea.
                    c_dsEROPSAreaApts.Tables(0).Rows.Remove(oFoundDataRow)
                    '* Apt - related changes
                    If c_dsEROPSAreaApts.Tables(0).Rows.Count = 0 Then
                        ' ..."Align disabled - enabled state of controls with the new state of apts present as datarows in dgrApts
                        NoApts_DisableCtrls(False)
                    End If
                End If
            End If
        End If
    End Sub
#End Region
#Region "btnCancel button code"
    Private Sub btnCancel_Click(ByVal sender As System.Object, _
                                ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Closes without saving; grid changes reach the database only through Apply or OK.
        Me.Close()
    End Sub
#End Region
#Region "btnApply button code"
    Private Sub btnApply_Click(ByVal sender As System.Object, _
                               ByVal e As System.EventArgs) Handles btnApply.Click
        ' An empty airport list is never sent, so these buttons cannot save an area with no
        ' airports.
        If dgrApts.Rows.Count = 0 Then
            MessageBox.Show(c_sNoAptsToSaveMsg, "No Airports To Save", _
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            asyncUpdateAreaAptsInDB(DelimitedStringOfAptICAOsForArea())
        End If

    End Sub
#End Region
#Region "btnOK button code"
    Private Sub btnOK_Click(ByVal sender As System.Object, _
                               ByVal e As System.EventArgs) Handles btnOK.Click
        If dgrApts.Rows.Count = 0 Then
            MessageBox.Show(c_sNoAptsToSaveMsg, "No Airports To Save", _
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            ' Set before the save starts so that the completion handler knows to close the form on
            ' success.
            c_boCloseForm = True
            asyncUpdateAreaAptsInDB(DelimitedStringOfAptICAOsForArea())
        End If
    End Sub
#End Region
    ''' <summary>
    ''' Fixes the three code and name columns at 65, 65 and 262 pixels, not resizable and read-only.
    ''' Airports can therefore change only through the add and delete buttons.
    ''' </summary>
    Private Sub ModifyLayoutOfDataGridView()
#Region "Widen"
        With dgrApts.Columns("IATA")
            .Width = 65
            .Resizable = System.Windows.Forms.DataGridViewTriState.False
            .ReadOnly = True
        End With
        With dgrApts.Columns("ICAO")
            .Width = 65
            .Resizable = System.Windows.Forms.DataGridViewTriState.False
            .ReadOnly = True
        End With
        With dgrApts.Columns("Name")
            .Width = 262
            .Resizable = System.Windows.Forms.DataGridViewTriState.False
            .ReadOnly = True
        End With
#End Region
    End Sub
    ''' <summary>
    ''' Color.Empty returns the text box and label to their default colour and hides the shared
    ''' message label, removing every red or green cue.
    ''' </summary>
    Public Sub ClrAllFeedbackMsgsAndFormatting()
        txtNewAreaName.ForeColor = Color.Empty
        lblNewAreaName.ForeColor = Color.Empty
        lblMsgsToUser.Visible = False
    End Sub
    ''' <summary>
    ''' Error and info messages share one label, so each new message replaces the previous one and
    ''' only the colour tells them apart.
    ''' </summary>
    Public Sub DisplayErrorLabel(ByVal sErrTxt As String)
        With lblMsgsToUser
            .Text = sErrTxt
            .ForeColor = Color.Red
            .Visible = True
        End With
    End Sub
    Public Sub DisplayInfoLabel(ByVal sInfoTxt As String)
        With lblMsgsToUser
            .Text = sInfoTxt
            .ForeColor = Color.Green
            .Visible = True
        End With
    End Sub
    ''' <summary>
    ''' Case-insensitive linear search of the loaded names. With no DataSet or no rows it returns
    ''' False, so a name is then never treated as a duplicate.
    ''' </summary>
    Public Function AreaNameContainedInAreasDropDownList_Chk(ByVal sAreaNameToChk As String) As Boolean
#Region "Find the area name if it already exists in the data in the c_dsEROPSAreaNames DataSet"
        If c_dsEROPSAreaNames IsNot Nothing AndAlso
            c_dsEROPSAreaNames.Tables(0).Rows.Count > 0 Then
            For Each R As DataRow In c_dsEROPSAreaNames.Tables(0).Rows
                If UCase(R.Item("AreaName").ToString) = UCase(sAreaNameToChk) Then
                    Return True
                End If
            Next
        End If
        Return False
#End Region
    End Function
    ''' <summary>
    ''' Adds a row to the bound table; if no airport DataSet exists, nothing is added. AcceptChanges
    ''' leaves the table with no pending changes, and the grid shows the row through the binding.
    ''' </summary>
    Public Sub AddDataRow(ByVal sCell0Value As String, _
                          ByVal sCell1Value As String, _
                          ByVal sCell2Value As String)
        If c_dsEROPSAreaApts IsNot Nothing Then        '* Add the airport as a new row to the c_dsEROPSAreaApts DataTable
            Dim oDT As DataTable = c_dsEROPSAreaApts.Tables(0)
            Dim oRow As DataRow = oDT.NewRow()
            oRow.Item(0) = sCell0Value
            oRow.Item(1) = sCell1Value
            oRow.Item(2) = sCell2Value
            oDT.Rows.Add(oRow)
            oDT.AcceptChanges()
        End If
    End Sub
    ''' <summary>
    ''' Marks the area name box red, selects its text for retyping and lists the allowed characters.
    ''' </summary>
    Public Sub txtNewAreaName_DisplayInvalidationInfo()
        With txtNewAreaName
            .ForeColor = Color.Red
            .Focus()
            .SelectAll()
        End With
        With lblMsgsToUser
            .Text = "Please use valid area name characters: A-Z, a-z, 0-9, -, _ and space"
            .ForeColor = Color.Red
            .Visible = True
        End With
    End Sub
    ''' <summary>
    ''' Checks one character at a time with the 1-based Mid. For example, "North-1" passes and
    ''' "N'th" fails at the apostrophe. Empty text passes because the loop never runs, which is why
    ''' callers test for "" first.
    ''' </summary>
    Public Function ValidateTextBoxEntry(ByVal oTheTextBox As TextBox) As Boolean
        Dim iICAOIATALen As Integer = Len(oTheTextBox.Text)
        For Forindex As Integer = 1 To iICAOIATALen
            Select Case Mid(oTheTextBox.Text, Forindex, 1)
                Case "A" To "Z"
                Case "a" To "z"
                Case "0" To "9"
                Case " ", "-", "_"
                Case Else
                    Return False
            End Select
        Next
        Return True
    End Function
    ''' <summary>
    ''' The code's length chooses the column to compare: 3 characters means IATA and 4 means ICAO.
    ''' Any other length returns True, so callers treat the code as present and never add it.
    ''' </summary>
    Public Function AptAlreadyPartOfArea_Chk(ByVal sICAOorIATAValue As String) As Boolean
#Region "Bypass code if empty 'c_dsEROPSAreaApts' Dataset OR if new apt code type to match does not have same length as an IATA or ICAO code"
        Dim sAptCodeType As String
        Select Case Len(sICAOorIATAValue)
            Case 3
                sAptCodeType = "IATA"
            Case 4
                sAptCodeType = "ICAO"
            Case Else
                Return True
        End Select
        If c_dsEROPSAreaApts IsNot Nothing AndAlso
            c_dsEROPSAreaApts.Tables(0).Rows.Count > 0 Then
            '* Make sure that UCase is always applied to the assessing code to make lookups less probable to fail due to case
            For Each R As DataRow In c_dsEROPSAreaApts.Tables(0).Rows
                ' Both sides are upper-cased, so "egll" matches a stored "EGLL".
                If UCase(R.Item(sAptCodeType).ToString) = UCase(sICAOorIATAValue) Then
                    Return True
                End If
            Next
        End If
        Return False
#End Region
    End Function
    ''' <summary>
    ''' Joins the ICAO codes with "&gt;" in the DataTable's row order, which grid sorting does not
    ''' change. For example, EGLL and LFPG give "EGLL&gt;LFPG"; an empty table gives "".
    ''' </summary>
    Public Function DelimitedStringOfAptICAOsForArea() As String
        Dim sAptICAOs As New StringBuilder()
        With sAptICAOs
            Dim boFirst As Boolean = True
            For Each R As DataRow In c_dsEROPSAreaApts.Tables(0).Rows
                '* Check for and deal with any 'Deleted' DataRows since this function is also called by the 'btnOK_Click' code to save changes before exit 
                If R.RowState <> DataRowState.Deleted Then
                    If Not boFirst Then
                        .Append(">")
                    Else
                        boFirst = False
                    End If
                    .Append(R.Item("ICAO"))
                End If
            Next
        End With
        Return sAptICAOs.ToString
    End Function
    ''' <summary>
    ''' Gives focus and selects all text so that the user can retype at once.
    ''' </summary>
    Public Sub FocusAndSelect(ByVal oTheTextBox As TextBox)
        With oTheTextBox
            .Focus()
            .SelectAll()
        End With
    End Sub
    ''' <summary>
    ''' If a column is already sorted, its direction is kept and either that column or the named one
    ''' is re-sorted. Otherwise the named column, or ICAO when the name is "", is sorted ascending.
    ''' </summary>
    Public Sub UpdateSortClmn(Optional ByVal sAptCodeTypeEntered As String = "")
        If dgrApts.SortedColumn IsNot Nothing Then
            Dim oSortDir As System.ComponentModel.ListSortDirection
            If dgrApts.SortOrder <> SortOrder.Descending Then
                oSortDir = System.ComponentModel.ListSortDirection.Ascending
            Else
                oSortDir = System.ComponentModel.ListSortDirection.Descending
            End If
            If sAptCodeTypeEntered = "" Then
                dgrApts.Sort(dgrApts.SortedColumn, oSortDir)
            Else
                dgrApts.Sort(dgrApts.Columns(sAptCodeTypeEntered), oSortDir)
            End If
        Else
            If sAptCodeTypeEntered = "" Then
                dgrApts.Sort(dgrApts.Columns("ICAO"), System.ComponentModel.ListSortDirection.Ascending)
            Else
                dgrApts.Sort(dgrApts.Columns(sAptCodeTypeEntered), System.ComponentModel.ListSortDirection.Ascending)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Scans the grid rows in display order, counting rows until the ICAO matches; a match on the
    ''' third row gives iRowIdx 2. If no row matches, the current cell is left unchanged.
    ''' </summary>
    Public Sub SetCurrentCell(ByVal sTheICAO As String, ByVal iTheClmnIdx As Integer)
#Region "Find ICAO that has been formerly entered"
        Dim boFound As Boolean = False
        Dim iRowIdx As Integer = 0
        For Each R As DataGridViewRow In dgrApts.Rows
            If R.Cells("ICAO").Value.ToString = sTheICAO Then
                boFound = True
                Exit For
            End If
            iRowIdx += 1
        Next
#End Region
#Region "Set cursor into 'Current Cell' at 1) just modified cell after remove or add apt change to the current apt or 2) after revert change"
        If boFound Then
            dgrApts.CurrentCell = dgrApts.Item(iTheClmnIdx, iRowIdx)
        End If
#End Region
    End Sub

#Region "c_sCurrentAptICAO and c_sPreviousAptICAO application to datagridview sorting methoed"
    ''' <summary>
    ''' Keeps c_sCurrentAptICAO in step with the row the user enters.
    ''' </summary>
    Private Sub dgrApts_RowEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgrApts.RowEnter
        'Set DIM variable with current apt ICAO of the entered row
        UpdateCurrentAptICAO(dgrApts.Item("ICAO", e.RowIndex).Value)
    End Sub
    ''' <summary>
    ''' After a sort, the previous value is passed back and then cleared, and the cursor is moved to
    ''' the row holding c_sCurrentAptICAO in the same column.
    ''' </summary>
    Private Sub dgrApts_Sorted(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgrApts.Sorted
#Region "Clear c_sPreviousAptICAO value if 'RowEnter' did not cover for a (necessary?) replace with current value"
        UpdateCurrentAptICAO(c_sPreviousAptICAO, True)
#End Region
        If dgrApts.CurrentCell IsNot Nothing Then
            SetCurrentCell(c_sCurrentAptICAO, dgrApts.CurrentCell.ColumnIndex)
        End If
    End Sub
    ''' <summary>
    ''' The values shift only when both are non-empty and differ. For example, current "EGLL" and
    ''' new "LFPG" give previous "EGLL" and current "LFPG". In dgrApts_Sorted, passing the previous
    ''' value back swaps them again to current "EGLL". The previous value is always cleared when the
    ''' flag is True.
    ''' </summary>
    Public Sub UpdateCurrentAptICAO(ByVal sNewCurrentAptICAO As String, Optional ByVal boClearValueForPreviousApt As Boolean = False)
        If sNewCurrentAptICAO <> "" And c_sCurrentAptICAO <> "" And sNewCurrentAptICAO <> c_sCurrentAptICAO Then
            c_sPreviousAptICAO = c_sCurrentAptICAO
            c_sCurrentAptICAO = sNewCurrentAptICAO
        End If
        '* Clear 'c_sPreviousAptICAO' value to make it ready for the next 'dgrApts_Sorted' event
        If boClearValueForPreviousApt = True Then
            c_sPreviousAptICAO = ""
        End If
    End Sub
#End Region
    ''' <summary>
    ''' Sorts by the clicked column and takes the direction from the grid's current state: Ascending
    ''' stays Ascending, while None or Descending gives Descending.
    ''' </summary>
    Private Sub dgrApts_ColumnHeaderMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles dgrApts.ColumnHeaderMouseClick
        Dim oColumn As DataGridViewColumn = dgrApts.SortedColumn

        Dim oSortDir As System.ComponentModel.ListSortDirection
        If dgrApts.SortOrder = SortOrder.Ascending Then
            oSortDir = System.ComponentModel.ListSortDirection.Ascending
        Else
            oSortDir = System.ComponentModel.ListSortDirection.Descending
        End If
        dgrApts.Sort(dgrApts.Columns(e.ColumnIndex), oSortDir)
    End Sub
End Class
