Imports PPSData
Imports PPSData.FastroutingData
Imports SelnoTix.Domain
Imports SelnoTix.Legacy

Partial Public Class clsMain
    ''' <summary>
    ''' The program's start (Main) for a window of the planning program: the application, settings
    ''' and log are the host's. The start-up data come from the ini file alone; the map is started as
    ''' the program starts it (its errors are reported, not thrown), and the window is shown modally,
    ''' so that the call returns when it is closed.
    ''' </summary>
    Friend Shared Sub StartInProcess(ByVal iniFile As String, ByVal frm As frmMain)
        EApplicationAccessor.SetApplicationInstance(ASConfiguration.EApplication.Instance)
        Map.ViewHandler.CurrentView = New PPSData.clsView
        StartData.StartUpMode = FastroutingMode.Normal
        StartData.CreateInitDep = True
        If Not ParseIniFile(iniFile) Then Throw New ArgumentException("Not a FastRouting ini file: " & iniFile)
        If StartData.STDDate = Nothing Then StartData.STDDate = Date.UtcNow
        StartData.BorderDataSet = EApplicationAccessor.GenericInstance.ApplicationSettings.GetInstalledBorderData.GetMostRecentValidBorderDataSet(StartData.STDDate, True)
        StartData.NAVDataSet = EApplicationAccessor.GenericInstance.ApplicationSettings.GetInstalledNAV2Data.GetMostRecentValidNAVDataSet(StartData.STDDate, False)
        ASRoute.NavigationDataManagerAccessor.Instance(StartData.STDDate, False)
        If StartData.StartUpMode <> FastroutingMode.Normal Then StartData.CreateInitDep = False

        MainForm = frm
        frm.Text = "LOADING " & My.Settings.FastroutingApplicationTitle & " please wait..."
        frm.ReadSizeAndLocation()
        frm.SetLocation()
        StartMainForm()
        If StartData.StartUpMode <> FastroutingMode.Normal Then AWYData.OtherLevels = True
        frm.Visible = False
        frm.ShowDialog()
    End Sub
End Class
