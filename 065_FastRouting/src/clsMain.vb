' Reads the startup request from the command line, fills the shared StartData, picks the map data
' valid at the departure time, then opens the main form and runs the message loop. Main runs the
' steps in a fixed order. It brings up configuration and logging, then shows the splash.
' SetStartupmode takes either an ini file path, one slash-delimited argument string, or a
' SHOWAIRWAY/SHOWROUTE keyword. SetSTD turns the departure time into StartData.STDDate, and the
' border and navigation data sets are chosen for that date. Last, one of three start routines
' creates frmMain in Normal, ShowAirway or ShowRoute mode.
Imports System.Data.OleDb
Imports System.Diagnostics
Imports SelnoTix
Imports SelnoTix.Domain
Imports SelnoTix.Geography.Calculations
Imports SelnoTix.Legacy
Imports SelnoTix.Utility
Imports SelnoTix.Utility.ASErrorHandling
Imports AutoFastroutingWrapper
Imports PPSData
Imports PPSData.FastroutingData

Public Class clsMain
    Public Shared Property Splash As frmSplash
    Public Shared Property MainForm As Form
    Public Shared Property PPSIcon As Icon
    Public Shared Property ColorSchemes As New Hashtable

    Public Shared Property PrintFont As New Font(FontFamily.GenericSansSerif, 8)
    Public Shared Property PrintBrush As New SolidBrush(Color.Black)
    Public Shared Property PrtSettings As New Printing.PrinterSettings

    ''' <summary>
    ''' Each marker is matched as a substring, and its value begins right after it, so the parser
    ''' adds the marker's length to the match index: "/ATCADEP/" is 9 characters, "/FLIGHTLEVEL/"
    ''' 13, "/SCHTIMEDEP/" 12, "/ACFT/" and "/USER/" 6, "/ACCOUNT/" and "/PPSNAME/" 9, "/ATCROUTE/"
    ''' 10.
    ''' </summary>
    Private Const FLIGHTLEVEL_ARG As String = "/FLIGHTLEVEL/"
    Private Const ATC_ADEP_ARG As String = "/ATCADEP/"
    Private Const ATC_DEST_ARG As String = "/ATCDEST/"
    Private Const SCH_TIME_DEP_ARG As String = "/SCHTIMEDEP/"
    Private Const ACFT_ARG As String = "/ACFT/"
    Private Const USER_ARG As String = "/USER/"
    Private Const ACCOUNT_ARG As String = "/ACCOUNT/"
    Private Const PPSNAME_ARG As String = "/PPSNAME/"
    Private Const ATCROUTE_ARG As String = "/ATCROUTE/"

    ''' <summary>
    ''' Windows Forms and its dialogs need a single-threaded apartment on the UI thread.
    ''' </summary>
    <STAThread>
    Public Shared Sub Main()
        Try
            ' The application instance and configuration are set up before any settings, web
            ' service or log call below reads them.
            ASConfiguration.EApplication.StartApplication(FastRoutingManagerFactory.Instance)
            EApplicationAccessor.SetApplicationInstance(ASConfiguration.EApplication.Instance)
            ConfigurationUtilities.ConfigurationHelper.ConfigInitialize()
            SelnoTix.Foundation.ASWebServices.WebServiceFactoryFacade.RegisterTokenService()
            SqlServerTypesIntegration.SqlServerTypes.Loader.LoadNativeAssemblies(AppDomain.CurrentDomain.BaseDirectory)
            ASLogManager.Instance.UseFileLog(
                IO.Path.Combine(PPSFileSystem.GetHomepath(), "Fastrouting.log"), "All",
                "%date{dd-MM-yy HH:mm:ss} %-5level %logger [%thread] - %message%newline")
            ' The splash is shown and DoEvents lets it paint before the slow data loading that
            ' follows.
            Splash = New frmSplash
            Splash.Show()
            Splash.Activate()
            Application.DoEvents()
            Map.ViewHandler.CurrentView = New PPSData.clsView

            ' This must run before the two defaults below, because an ini file or the command line
            ' can already set OutputDir and, through SetSTD, STDDate.
            SetStartupmode()

            ' An ini OUTPUTDIR is kept only if that directory exists; otherwise the /OUTPUTDIR/
            ' command-line argument is used, or an empty string if there is none.
            If String.IsNullOrEmpty(StartData.OutputDir) Then
                StartData.OutputDir = GetOutputDir()
            End If

            ' Nothing here is the default Date value, so a missing or unparsed departure time
            ' means the flight is planned for the current UTC time.
            If StartData.STDDate = Nothing Then StartData.STDDate = Date.UtcNow
            ' Border and navigation data sets are chosen by validity at STDDate, so a future
            ' departure gets the data set in force on that day.
            StartData.BorderDataSet = EApplicationAccessor.GenericInstance.ApplicationSettings.GetInstalledBorderData.GetMostRecentValidBorderDataSet(StartData.STDDate, True)
            StartData.NAVDataSet = EApplicationAccessor.GenericInstance.ApplicationSettings.GetInstalledNAV2Data.GetMostRecentValidNAVDataSet(StartData.STDDate, False)
            ASRoute.NavigationDataManagerAccessor.Instance(StartData.STDDate, False)

            ASLogManager.Instance.GetLogger(New clsMain().GetType).Debug("Starting Fastrouting")
            ' A mode other than these three opens no form, but Application.Run below still starts.
            If StartData.StartUpMode = FastroutingMode.Normal Then
                StartFastRouting()
            ElseIf StartData.StartUpMode = FastroutingMode.ShowAirway Then
                ShowAirway()
            ElseIf StartData.StartUpMode = FastroutingMode.ShowRoute Then
                ShowRoute()
            End If
            ASLogManager.Instance.GetLogger(New clsMain().GetType).Debug("Fastrouting started")
            ASLogManager.Instance.GetLogger(New clsMain().GetType).Debug("Closing splash")
            Splash.Close()
            ASLogManager.Instance.GetLogger(New clsMain().GetType).Debug("Splash closed")
            ASLogManager.Instance.GetLogger(New clsMain().GetType).Debug("Running Application")
            ' Run is called without a form, so the loop keeps going until Application.Exit is
            ' called, even while the main form is hidden. The next log line only runs after the
            ' loop ends.
            Application.Run()

            ASLogManager.Instance.GetLogger(New clsMain().GetType).Debug("Application Running")

        Catch ex As Exception
            ' Any failure during startup is passed to the shared error handler and Main returns
            ' without entering the message loop.
            ErrorHandler.CatchError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Only the normal mode hands the main form to the splash; the airway and route modes skip that
    ''' step.
    ''' </summary>
    Private Shared Sub StartFastRouting()
        Try
            InitMainForm()
            InitSplashForm(MainForm)
            StartMainForm()
            MainForm.Focus()

        Catch ex As Exception
            ErrorHandler.CatchError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Airway display shows every direction of the airway. OtherLevels is set only after the form
    ''' has started, so LoadForm and Start still see its earlier value.
    ''' </summary>
    Private Shared Sub ShowAirway()
        Try
            StartData.CreateInitDep = False
            AWYData.AirwayAllDirections = True
            InitMainForm()
            StartMainForm()
            MainForm.Focus()
            AWYData.OtherLevels = True
        Catch ex As Exception
            ErrorHandler.CatchError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Like ShowAirway, but the airway direction setting is left alone; CreateInitDep is cleared
    ''' before the form loads.
    ''' </summary>
    Private Shared Sub ShowRoute()
        Try
            StartData.CreateInitDep = False
            InitMainForm()
            StartMainForm()
            MainForm.Focus()
            AWYData.OtherLevels = True
        Catch ex As Exception
            ErrorHandler.CatchError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Show creates the window and raises its Load event, and the form is then hidden at once. It
    ''' stays hidden while its saved size and location are read and applied, so the user does not
    ''' see it move.
    ''' </summary>
    Private Shared Sub InitMainForm()
        Try
            MainForm = New frmMain
            MainForm.Text = "LOADING " & My.Settings.FastroutingApplicationTitle & " please wait..."
            MainForm.Show()
            MainForm.Visible = False
            CType(MainForm, frmMain).ReadSizeAndLocation()
            CType(MainForm, frmMain).SetLocation()
        Catch ex As Exception
            ErrorHandler.CatchError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' DoEvents between the steps lets queued UI messages, such as splash repaints, be handled
    ''' during the long LoadForm and Start calls.
    ''' </summary>
    Private Shared Sub StartMainForm()
        Try
            Application.DoEvents()
            Dim frm As frmMain = CType(MainForm, frmMain)
            ' MainForm is still Nothing when InitMainForm failed before the assignment, so the
            ' application ends instead of starting an empty form.
            If frm Is Nothing Then
                Application.Exit()
                Exit Sub
            End If
            frm.LoadForm()
            Application.DoEvents()
            frm.Start()
            Application.DoEvents()

        Catch ex As Exception
            ErrorHandler.CatchError(ex)
        End Try
    End Sub

    Private Shared Sub InitSplashForm(frm As frmMain)
        Try
            Splash.Initialize(frm)
        Catch ex As Exception
            ErrorHandler.CatchError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' GetCommandLineArgs also returns the program path as its first entry, so every argument, that
    ''' one included, is first tried as an ini file.
    ''' </summary>
    Private Shared Sub SetStartupmode()
        Dim strVar As String
        Dim startupMode As FastroutingMode = FastroutingMode.Normal
        Try
            Dim CommandString() As String = Environment.GetCommandLineArgs
            For Each strVar In CommandString
                ' A parsed ini file ends the method here, skipping the mode assignment and the
                ' user default below. The ShowRoute and ShowAirway ini loaders therefore set
                ' StartUpMode themselves, while a normal ini file leaves it as it was.
                If LoadStartupDataFromIniFile(strVar) Then Exit Sub
                ' Exit For leaves strVar holding this argument, and the airway id is read from it
                ' after the loop.
                If strVar.ToUpper.IndexOf("SHOWAIRWAY", StringComparison.Ordinal) >= 0 Then
                    startupMode = FastroutingMode.ShowAirway
                    Exit For
                End If
                ' Only the /ATCADEP/ marker is searched in the upper-cased text; /ATCDEST/ and
                ' /ATCROUTE/ must already be upper case to match. This branch does not leave the
                ' loop, so a later argument can still change the mode.
                If strVar.ToUpper.IndexOf(ATC_ADEP_ARG, StringComparison.Ordinal) >= 0 And strVar.IndexOf(ATC_DEST_ARG, StringComparison.Ordinal) >= 0 And strVar.IndexOf(ATCROUTE_ARG, StringComparison.Ordinal) >= 0 Then
                    startupMode = LoadStartupDataFromCommandLineArgs(strVar)
                ElseIf strVar.ToUpper.IndexOf("SHOWROUTE", StringComparison.Ordinal) >= 0 Then
                    startupMode = FastroutingMode.ShowRoute
                    Exit For
                End If
            Next strVar

            If startupMode = FastroutingMode.ShowAirway Then
                ' The replace is case-sensitive: for "ShowAirwayUL9" it leaves "UL9", 3
                ' characters, stored as the airway id; an argument still longer than 6 characters
                ' sets no airway.
                strVar = strVar.Replace("ShowAirway", "")

                If strVar.Length <= 6 Then    'airway id
                    StartData.AirwayId = strVar
                End If
            End If
            StartData.StartUpMode = startupMode
            ' The signed-in user is the fallback when no USER, ACCOUNT or PPSNAME value picked
            ' one.
            If StartData.CurrentUser Is Nothing Then StartData.CurrentUser = PPS2CBSettings.GetCurrentUser()
        Catch ex As Exception
            ErrorHandler.CatchError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Expects one argument such as "/ATCADEP/AAAA/ATCDEST/BBBB/FLIGHTLEVEL/350/ATCROUTE/X_Y/".
    ''' Markers are found in an upper-case copy but values are cut from the original, so their case
    ''' is kept. Each value ends at the next "/".
    ''' </summary>
    Private Shared Function LoadStartupDataFromCommandLineArgs(args As String) As FastroutingMode
        Dim mode As FastroutingMode = FastroutingMode.Normal
        Dim strArgs As String = args.ToUpperInvariant()
        If strArgs.IndexOf("/SHOWROUTE/", StringComparison.Ordinal) >= 0 Then
            mode = FastroutingMode.ShowRoute
            Map.ViewHandler.ShowRouteWaypoints = True
        End If
        ' For "/ATCADEP/AAAA/..." the marker is at 0, so the value starts at 9. The next "/" is at
        ' 13, which gives a length of 4 and the value "AAAA".
        Dim ArgStart As Integer = strArgs.IndexOf(ATC_ADEP_ARG, StringComparison.Ordinal) + 9
        Dim ArgLength As Integer = args.IndexOf("/", ArgStart, StringComparison.Ordinal) - ArgStart
        StartData.StrAdep = args.Substring(ArgStart, ArgLength).Trim
        ArgStart = strArgs.IndexOf(ATC_DEST_ARG, StringComparison.Ordinal) + 9
        ArgLength = args.IndexOf("/", ArgStart, StringComparison.Ordinal) - ArgStart
        StartData.StrDest = args.Substring(ArgStart, ArgLength).Trim
        If strArgs.IndexOf(FLIGHTLEVEL_ARG, StringComparison.Ordinal) >= 0 Then
            ArgStart = strArgs.IndexOf(FLIGHTLEVEL_ARG, StringComparison.Ordinal) + 13
            ArgLength = args.IndexOf("/", ArgStart, StringComparison.Ordinal) - ArgStart
            StartData.FlightLevel = args.Substring(ArgStart, ArgLength).Trim
            StartData.ATCFlightLevel = StartData.FlightLevel
            StartData.OrigFlightLevel = StartData.FlightLevel
        End If
        If strArgs.IndexOf(SCH_TIME_DEP_ARG) >= 0 Then
            ArgStart = strArgs.IndexOf(SCH_TIME_DEP_ARG) + 12
            ArgLength = args.IndexOf("/", ArgStart) - ArgStart
            SetSTD(args.Substring(ArgStart, ArgLength).Trim)
        End If
        ' ACFT is read before USER whatever their order on the command line, so LoadAircraft below
        ' already has the aircraft.
        If strArgs.IndexOf(ACFT_ARG) >= 0 Then
            ArgStart = strArgs.IndexOf(ACFT_ARG) + 6
            ArgLength = args.IndexOf("/", ArgStart) - ArgStart
            StartData.ACFT = args.Substring(ArgStart, ArgLength).Trim
        End If
        If strArgs.IndexOf(USER_ARG) >= 0 Then
            ArgStart = strArgs.IndexOf(USER_ARG) + 6
            ArgLength = args.IndexOf("/", ArgStart) - ArgStart
            StartData.CurrentUser = PPS2CBSettings.GetUserByUserName(args.Substring(ArgStart, ArgLength).Trim)
            LoadAircraft()
        End If
        ' ACCOUNT and then PPSNAME replace any user set before them, so PPSNAME wins over ACCOUNT,
        ' which wins over USER; an aircraft already loaded for USER stays.
        If strArgs.IndexOf(ACCOUNT_ARG) >= 0 Then
            ArgStart = strArgs.IndexOf(ACCOUNT_ARG) + 9
            ArgLength = args.IndexOf("/", ArgStart) - ArgStart
            Dim IAccount = PPS2CBSettings.GetAccountByPPSName(args.Substring(ArgStart, ArgLength).Trim)
            StartData.CurrentUser = MSettingsManager.Instance.GetUser(IAccount, False)
        End If
        If strArgs.IndexOf(PPSNAME_ARG) >= 0 Then
            ArgStart = strArgs.IndexOf(PPSNAME_ARG) + 9
            ArgLength = args.IndexOf("/", ArgStart) - ArgStart
            Dim IAccount = PPS2CBSettings.GetAccountByPPSName(args.Substring(ArgStart, ArgLength).Trim)
            StartData.CurrentUser = MSettingsManager.Instance.GetUser(IAccount, False)
        End If
        ' The route runs to the end of the argument, since it is not cut at a "/". That makes
        ' /ATCROUTE/ the last marker, and a single trailing "/" is dropped. Underscores stand for
        ' spaces, so "AAA_UL9_BBB/" becomes "AAA UL9 BBB".
        ArgStart = strArgs.IndexOf(ATCROUTE_ARG) + 10
        StartData.ATCRoute = args.Substring(ArgStart).Replace("_", " ").Trim()
        If StartData.ATCRoute.EndsWith("/") Then
            StartData.ATCRoute = StartData.ATCRoute.Substring(0, StartData.ATCRoute.Length - 1)
        End If
        Return mode
    End Function

    ''' <summary>The user's aircraft (ACFT) at the flight level, on the command line as in the ini file.</summary>
    Private Shared Sub LoadAircraft()
        ' It needs both a user and an aircraft; the cruise speed is looked up for FlightLevel, so
        ' that value must be set before this call.
        If StartData.CurrentUser IsNot Nothing AndAlso Not String.IsNullOrEmpty(StartData.ACFT) Then
            'get only the ACType so we do not need a aircraft/performance/flightplandata license
            Dim ac As New PPSData.clsAcftData(StartData.CurrentUser)
            ac.Load(StartData.ACFT)
            StartData.ACFTType = ac.GetACType()
            ' Its cruise speed at the level, which the times along the route take, and its
            ' ETOPS distances, the radii of the circles around the ETOPS airports.
            StartData.Speed = ac.GetCruiseSpeed(StartData.FlightLevel)
            ' TakeWhile keeps the certifications in order up to the first with no distance:
            ' distances 120, 0 and 180 give one entry, not two.
            StartData.EtopsCertifications = {New EtopsCertification With {.Distance = ac.GetETOPSDistance0(), .Minutes = ac.GetETOPSMinutes0()},
                                             New EtopsCertification With {.Distance = ac.GetETOPSDistance1(), .Minutes = ac.GetETOPSMinutes1()},
                                             New EtopsCertification With {.Distance = ac.GetETOPSDistance2(), .Minutes = ac.GetETOPSMinutes2()}}.TakeWhile(Function(c) c.Distance > 0).ToList()
        End If
    End Sub

    ''' <summary>
    ''' Any argument may be passed, the program path included; False means it was not read as an ini
    ''' file and SetStartupmode goes on to the other checks.
    ''' </summary>
    Private Shared Function LoadStartupDataFromIniFile(iniFile As String) As Boolean
        Return ParseIniFile(iniFile)
    End Function

    ''' <summary>
    ''' The overload is chosen by the concrete ini type; a file that parses but is none of the three
    ''' types still returns False.
    ''' </summary>
    Private Shared Function ParseIniFile(iniFilePath As String) As Boolean
        Dim Parser = New IniFileParser
        Parser.InitializeParser()
        Dim ReturnValue As Boolean
        Dim IniFile As IniFileBase = Nothing
        If Parser.ParseIniFile(iniFilePath, IniFile) Then
            If TypeOf IniFile Is NormalIniFile Then
                LoadIniFileData(CType(IniFile, NormalIniFile))
                ReturnValue = True
            ElseIf TypeOf IniFile Is ShowRouteIniFile Then
                LoadIniFileData(CType(IniFile, ShowRouteIniFile))
                ReturnValue = True
            ElseIf TypeOf IniFile Is ShowAirwayIniFile Then
                LoadIniFileData(CType(IniFile, ShowAirwayIniFile))
                ReturnValue = True
            End If
        End If

        Return ReturnValue

    End Function

    Private Shared Sub LoadIniFileData(IniFile As NormalIniFile)
        Dim uniqueId = IniFile.GetValue(IniFileParser.IniFileKeys.UNIQUEID.ToString)
        Dim id As Guid = StartData.UniqueFlightId
        Guid.TryParse(uniqueId, id)
        StartData.UniqueFlightId = id
        StartData.StrAdep = IniFile.GetValue(IniFileParser.IniFileKeys.ADEP.ToString)
        StartData.StrDest = IniFile.GetValue(IniFileParser.IniFileKeys.DEST.ToString)

        Dim strValue = IniFile.GetValue(IniFileParser.IniFileKeys.FLIGHTLEVEL.ToString)

        ' A non-numeric level leaves all three flight levels as they were; a numeric one sets them
        ' together, just as the command line does.
        If IsNumeric(strValue) Then
            StartData.FlightLevel = CInt(strValue)
            StartData.ATCFlightLevel = StartData.FlightLevel
            StartData.OrigFlightLevel = StartData.FlightLevel
        End If

        strValue = IniFile.GetValue(IniFileParser.IniFileKeys.STD.ToString)
        If Not String.IsNullOrEmpty(strValue) Then SetSTD(strValue)

        StartData.ACFT = IniFile.GetValue(IniFileParser.IniFileKeys.ACFT.ToString)

        StartData.ATCRoute = IniFile.GetValue(IniFileParser.IniFileKeys.ATCROUTE.ToString)
        ' The trailing "/" is removed first, so a route that was only "/" also ends up as
        ' "NEWROUTE".
        If StartData.ATCRoute.EndsWith("/") Then
            StartData.ATCRoute = StartData.ATCRoute.Substring(0, StartData.ATCRoute.Length - 1)
        End If
        If String.IsNullOrEmpty(StartData.ATCRoute) Then StartData.ATCRoute = "NEWROUTE"
        strValue = IniFile.GetValue(IniFileParser.IniFileKeys.OUTPUTDIR.ToString)
        If IO.Directory.Exists(strValue) Then
            StartData.OutputDir = strValue
        End If
        strValue = IniFile.GetValue(IniFileParser.IniFileKeys.ISEROPSFLIGHT.ToString)
        Dim isEr As Boolean
        Dim iEr As Integer
        ' "True" or "False" sets the flag either way, and "1" turns it on; any other value, "0"
        ' included, leaves the current setting.
        If Boolean.TryParse(strValue, isEr) Then
            Map.ViewHandler.DrawEropsCircles = isEr
        ElseIf Integer.TryParse(strValue, iEr) AndAlso iEr = 1 Then
            Map.ViewHandler.DrawEropsCircles = True
        End If
        StartData.ETOPSAirportList = IniFile.GetValue(IniFileParser.IniFileKeys.EROPSAIRPORTLIST.ToString)
        strValue = IniFile.GetValue(IniFileParser.IniFileKeys.ISPDPFLIGHT.ToString)
        Dim isPdp As Boolean
        Dim iPdp As Integer
        If Boolean.TryParse(strValue, isPdp) Then
            StartData.IsPDPFlight = isPdp
        ElseIf Integer.TryParse(strValue, iPdp) AndAlso iPdp = 1 Then
            StartData.IsPDPFlight = True
        End If
        StartData.PDPPointName = IniFile.GetValue(IniFileParser.IniFileKeys.PDPPOINT.ToString)
        StartData.PDPPointLat = TalnoRex.PPSNumbers.ParsePPSDouble(IniFile.GetValue(IniFileParser.IniFileKeys.PDPPOINTLAT.ToString), 0)
        StartData.PDPPointLon = TalnoRex.PPSNumbers.ParsePPSDouble(IniFile.GetValue(IniFileParser.IniFileKeys.PDPPOINTLON.ToString), 0)
        ' USER, then ACCOUNT, then PPSNAME, with the last one present deciding the user, as on the
        ' command line. ACFT and the flight level are already read at this point, so LoadAircraft
        ' can use them.
        strValue = IniFile.GetValue(IniFileParser.IniFileKeys.USER.ToString)
        If Not String.IsNullOrEmpty(strValue) Then
            StartData.CurrentUser = PPS2CBSettings.GetUserByUserName(strValue)
            LoadAircraft()
        End If
        strValue = IniFile.GetValue(IniFileParser.IniFileKeys.ACCOUNT.ToString)
        If Not String.IsNullOrEmpty(strValue) Then
            Dim IAccount = PPS2CBSettings.GetAccountByPPSName(strValue)
            StartData.CurrentUser = MSettingsManager.Instance.GetUser(IAccount, False)
        End If
        strValue = IniFile.GetValue(IniFileParser.IniFileKeys.PPSNAME.ToString)
        If Not String.IsNullOrEmpty(strValue) Then
            Dim IAccount = PPS2CBSettings.GetAccountByPPSName(strValue)
            StartData.CurrentUser = MSettingsManager.Instance.GetUser(IAccount, False)
        End If
        StartData.FlightRules = IniFile.GetValue(IniFileParser.IniFileKeys.FLIGHTRULES.ToString).ToUpperInvariant

    End Sub


    ''' <summary>
    ''' No aircraft is loaded for a route display, and the route's waypoints are turned on for the
    ''' map.
    ''' </summary>
    Private Shared Sub LoadIniFileData(IniFile As ShowRouteIniFile)
        StartData.StartUpMode = FastroutingMode.ShowRoute
        StartData.ATCRoute = IniFile.GetValue(IniFileParser.IniFileKeys.ATCROUTE.ToString)
        If StartData.ATCRoute.EndsWith("/") Then
            StartData.ATCRoute = StartData.ATCRoute.Substring(0, StartData.ATCRoute.Length - 1)
        End If
        StartData.StrAdep = IniFile.GetValue(IniFileParser.IniFileKeys.ADEP.ToString)
        StartData.StrDest = IniFile.GetValue(IniFileParser.IniFileKeys.DEST.ToString)

        Dim strValue = IniFile.GetValue(IniFileParser.IniFileKeys.FLIGHTLEVEL.ToString)

        If IsNumeric(strValue) Then
            StartData.FlightLevel = CInt(strValue)
            StartData.ATCFlightLevel = StartData.FlightLevel
            StartData.OrigFlightLevel = StartData.FlightLevel
        End If

        strValue = IniFile.GetValue(IniFileParser.IniFileKeys.STD.ToString)
        If Not String.IsNullOrEmpty(strValue) Then SetSTD(strValue)
        strValue = IniFile.GetValue(IniFileParser.IniFileKeys.USER.ToString)
        If Not String.IsNullOrEmpty(strValue) Then
            StartData.CurrentUser = PPS2CBSettings.GetUserByUserName(strValue)
        End If
        Map.ViewHandler.ShowRouteWaypoints = True
    End Sub

    Private Shared Sub LoadIniFileData(IniFile As ShowAirwayIniFile)
        StartData.StartUpMode = FastroutingMode.ShowAirway
        Dim value = IniFile.GetValue(IniFileParser.IniFileKeys.SHOWAIRWAY.ToString)
        ' "MAINID=42" or "MAINID 42": Substring(6) drops the six letters of MAINID, then a leading
        ' "=" is removed, giving "42". A value that is not a number sets no id.
        If value.ToUpper.IndexOf("MAINID") >= 0 Then
            value = value.Substring(6).Trim
            If value.StartsWith("=") Then value = value.Substring(1).Trim
            If IsNumeric(value) Then
                StartData.AirwayMainId = CInt(value)
            End If
        ElseIf value.Length <= 6 Then    'airway id
            StartData.AirwayId = value
        End If

        Dim strValue = IniFile.GetValue(IniFileParser.IniFileKeys.STD.ToString)
        If Not String.IsNullOrEmpty(strValue) Then SetSTD(strValue)

        value = IniFile.GetValue(IniFileParser.IniFileKeys.USER.ToString)
        If Not String.IsNullOrEmpty(value) Then
            StartData.CurrentUser = PPS2CBSettings.GetUserByUserName(value)
        End If

    End Sub

    ''' <summary>
    ''' Returns the text between "/OUTPUTDIR/", 11 characters, and the next "/" in the first
    ''' argument that has the marker. It returns an empty string when no argument has it or when
    ''' reading it fails.
    ''' </summary>
    Private Shared Function GetOutputDir() As String
        Dim strVar As String
        Dim Value As String = ""
        Try
            Dim CommandString() As String = Environment.GetCommandLineArgs()
            Dim intPos As Integer
            Dim intLen As Integer
            For Each strVar In CommandString
                If strVar.ToUpper.IndexOf("/OUTPUTDIR/") >= 0 Then
                    intPos = strVar.ToUpper.IndexOf("/OUTPUTDIR/") + 11
                    intLen = strVar.IndexOf("/", intPos) - intPos
                    Value = strVar.Substring(intPos, intLen).Trim
                    Exit For
                End If
            Next strVar
        Catch ex As Exception
            ErrorHandler.CatchError(ex)
        End Try
        Return Value
    End Function

    ''' <summary>
    ''' Accepts an empty string, 8 digits MMddHHmm or 12 digits yyyyMMddHHmm; STD keeps the text,
    ''' and STDDate changes only for lengths 8 and 12.
    ''' </summary>
    Private Shared Sub SetSTD(strSTD As String)
        Try

            StartData.STD = strSTD
            ' Empty becomes today's date plus "1200", which is 12 characters, so it is read below
            ' as noon today.
            If StartData.STD = "" Then StartData.STD = Date.Today.ToString("yyyyMMdd") & "1200"
            If StartData.STD.Length = 8 Then
                ' The 8-digit form has no year. From October on, a January or February time is
                ' taken as next year: in November, "01151230" becomes 15 January of next year at
                ' 12:30.
                If Today.Month >= 10 And CInt(StartData.STD.Substring(0, 2)) <= 2 Then
                    StartData.STDDate = New Date(Today.Year + 1,
                                                 CInt(StartData.STD.Substring(0, 2)), CInt(StartData.STD.Substring(2, 2)),
                                                 CInt(StartData.STD.Substring(4, 2)), CInt(StartData.STD.Substring(6, 2)), 0)
                Else
                    StartData.STDDate = New Date(Today.Year,
                                                 CInt(StartData.STD.Substring(0, 2)), CInt(StartData.STD.Substring(2, 2)),
                                                 CInt(StartData.STD.Substring(4, 2)), CInt(StartData.STD.Substring(6, 2)), 0)
                End If
            ElseIf StartData.STD.Length = 12 Then
                StartData.STDDate = New Date(CInt(StartData.STD.Substring(0, 4)),
                                             CInt(StartData.STD.Substring(4, 2)), CInt(StartData.STD.Substring(6, 2)),
                                             CInt(StartData.STD.Substring(8, 2)), CInt(StartData.STD.Substring(10, 2)), 0)

            End If

        Catch ex As Exception
            ' Bad digits or an invalid date are rethrown wrapped. Both the command-line and the
            ' ini paths reach this from inside SetStartupmode, whose handler catches the error.
            Throw New Exception("PPSData - clsStartData", ex)
        End Try


    End Sub

End Class
