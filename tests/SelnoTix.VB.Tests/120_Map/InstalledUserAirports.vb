Namespace MapTests
    ' The user's airports as an installation holds them: the installed CSV configuration's list
    ' (PPS8CSV.CSV in the program data configuration folder, Mono: /usr/share/SELNOTIX/PPS8/Configuration)
    ' names UserApt.csv, UserNav.csv (the user's waypoints, none) and SIDSTARAvlb.csv (the SID/STAR closures,
    ' none), which stand in the account's data folder. Disposing removes what was
    ' written and puts back a list that was there before.
    Public Class InstalledUserAirports
        Implements IDisposable

        Private ReadOnly m_List As String
        Private ReadOnly m_Saved As String
        Private ReadOnly m_Created As String
        Public ReadOnly Closures As String
        Private ReadOnly m_Data As String

        Public Sub New(ByVal user As ASInterfaces.UserInterfaces.IUser, ByVal ParamArray rows As String())
            Dim config = SelnoTix.Legacy.MFileLocationsManager.Instance().ProgramDataConfigurationDir()
            Dim folder = config
            While Not Directory.Exists(Path.GetDirectoryName(folder))
                folder = Path.GetDirectoryName(folder)
            End While
            If Not Directory.Exists(folder) Then m_Created = folder
            Directory.CreateDirectory(config)
            m_List = Path.Combine(config, "PPS8CSV.CSV")
            If File.Exists(m_List) Then m_Saved = File.ReadAllText(m_List)
            File.WriteAllText(m_List, "UserApt.csv" & vbCrLf & "UserNav.csv" & vbCrLf & "SIDSTARAvlb.csv" & vbCrLf)
            Dim data = SelnoTix.Legacy.PPS2CBSettings.CompanyDataDir(user.CurrentAccount)
            m_Data = data
            Directory.CreateDirectory(data)
            File.WriteAllLines(Path.Combine(data, "UserApt.csv"), {"ICAO;Name;Lat;Lon;Var;Elev;RwyL;IATA;Remarks"}.Concat(rows))
            File.WriteAllText(Path.Combine(data, "UserNav.csv"), "ID;Name;Var;Lat;Lon;FL;Type;Awy" & vbCrLf)
            Closures = Path.Combine(data, "SIDSTARAvlb.csv")
            File.WriteAllText(Closures, "PointTypeId;PtId;SIDSTARId;AptId;Active;FromToAPT;Rwy;DOW;ValidFrom;ValidTo;Remarks" & vbCrLf)
            PPSData.FastroutingData.DataLists.SIDSTARCSVList.Clear()
            PPSData.FastroutingData.DataLists.UserAptList = New List(Of SelnoTix.Legacy.MapItems.clsMapItem)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            PPSData.FastroutingData.DataLists.SIDSTARCSVList.Clear()
            PPSData.FastroutingData.DataLists.UserAptList = New List(Of SelnoTix.Legacy.MapItems.clsMapItem)
            If m_Saved IsNot Nothing Then
                File.WriteAllText(m_List, m_Saved)
            Else
                File.Delete(m_List)
            End If
            If m_Created IsNot Nothing Then Directory.Delete(m_Created, True)
            For Each name In {"UserApt.csv", "UserNav.csv", "SIDSTARAvlb.csv"}
                File.Delete(Path.Combine(m_Data, name))
            Next
        End Sub
    End Class
End Namespace
