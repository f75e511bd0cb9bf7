Imports System.Windows.Forms
Imports AutorouteClasses
Imports FastRouting
Imports PPSData.FastroutingData
Imports SelnoTix.Legacy.Navigation
Imports SelnoTix.Legacy.NavItems
Imports SelnoTix.VB.Tests.FastroutingSharedData
Imports SelnoTix.VB.Tests.MapTests

Namespace FastRoutingTests
    ' The auto-route dialog as the main form's Route menu opens it, on the installation of the collection
    ' with MapNav2's data set installed, and the user's waypoints and SID/STAR closures from the
    ' installed CSV configuration.
    <Collection(InstalledSuite.Name)>
    Public Class AutoRouteTests
        ' The dialog reads the closures (a STAR closed at Munich is not to be used), searches and
        ' closes; the shortest route found runs from Frankfurt to Munich.
        <Fact>
        Public Sub AutoRouteDialogFindsTheRoute()
            Assert.True(MapRouteTests.Installed())
            MapTests.MapTests.NewMap()
            Dim account As New SelnoTix.Legacy.LegacyPPSAccount(1, "LON", True, "London Air", New SelnoTix.Utility.ASIoUtility.ASDirectory(Path.Combine(Installation.SharedFolder, "EGLL")))
            Dim user As New SelnoTix.Legacy.LegacyPPSUser(1, "LONanna", "pw", account, True)
            Using installed As New InstalledUserAirports(user)
                File.AppendAllText(installed.Closures, "STAR;MIQ;MIQ1A;EDDM;;;;;;;closed" & vbCrLf)
                StartData.CurrentUser = user
                StartData.STDDate = New Date(2024, 3, 1, 9, 30, 0)
                StartData.ADEP = New clsAPT(New clsPosition(50.033, 8.57), "EDDF")
                StartData.DEST = New clsAPT(New clsPosition(48.354, 11.786), "EDDM")
                StartData.FlightLevel = 350
                StartData.AvoidFIR = ""
                Common.CurrentItem = Nothing
                Dim main As New frmMain
                clsMain.MainForm = main
                Dim map As New Map.clsMap(user, main)
                GetType(frmMain).GetProperty("MainMap", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(main, map)
                map.Initialize(StartData.ADEP.Position, StartData.DEST.Position)
                Using frm As New frmStartAutoRoute With {.CurrentUser = user}
                    frm.Show()
                    Dim until = Date.Now.AddSeconds(120)
                    While frm.Visible AndAlso Date.Now < until
                        Application.DoEvents()
                        Threading.Thread.Sleep(20)
                    End While
                    Assert.False(frm.Visible, "the search did not end")
                    Dim closed = frmMain.AutoRouteStartData.NoUseStarList.Single()
                    Assert.Equal("MIQ1A", closed.ProcedureIdentifier)
                    Assert.Equal("EDDM", closed.AirportIdentifier)
                    Assert.Empty(frmMain.AutoRouteStartData.UDWPList)
                    Dim route = frm.GetShortestRoute()
                    Assert.Equal("EDDF", route.Adep.Id)
                    Assert.Contains("MIQ", route.RouteStart.Concat(route.RouteSegments).Select(Function(s) s.SlutId))
                End Using
            End Using
        End Sub
    End Class
End Namespace
