Imports System.Data
Imports System.Threading
Imports System.Windows.Forms
Imports ASConfiguration
Imports Microsoft.Win32
Imports SelnoTix.Domain.ManagerFactory
Imports SelnoTix.Foundation.ASWebServices
Imports SelnoTix.VB.Tests.SuitePrograms
Imports UsableEROPSAlternatesSpecifier

Namespace EROPSAlternatesSpecifierTests
    ' The ETOPS alternates specifier against the stand-in back-end. Its start (the application
    ' framework with its settings) runs as a copy in its own process; the form's jobs run on a
    ' message loop of the test's own, on an installation in the test's registry whose user is the
    ' stand-in's admin1 (company-settings admin).
    <Collection("SuitePrograms")>
    Public Class SpecifyAptsTests
        Implements IClassFixture(Of BackEnd)

        Private Const Vendor As String = "SOFTWARE\SELNOTIX"
        Private ReadOnly StandIn As BackEnd
        Private ReadOnly CommDir As String = Path.Combine(Path.GetTempPath(), "erops-" & Guid.NewGuid().ToString("N"))

        Public Sub New(ByVal backEnd As BackEnd)
            StandIn = backEnd
            Directory.CreateDirectory(CommDir)
        End Sub

        ' The start's ini argument, which the program takes only with ":\" in its path: Mono has no
        ' drive letters, so the file lies in a folder named "C:" of the comm dir.
        Private Function IniFile(ByVal currentList As String) As String
            Directory.CreateDirectory(Path.Combine(CommDir, "C:"))
            File.WriteAllText(Path.Combine(CommDir, "C:", "flt.ini"), "OUTPUTDIR;" & CommDir & vbCrLf & "CURRENTAPTLIST;" & currentList & vbCrLf)
            Return CommDir & "/C:\flt.ini"
        End Function

        ' J1: started as the crew starts it, with a flight's ini file: the ini's current list is
        ' written to the list file of its output folder, and the form loads from the back-end.
        <Fact>
        Public Sub StartWithIniFileWritesItsCurrentList()
            Using program = New ProgramRun("073_UsableEROPSAlternatesSpecifier", "UsableEROPSAlternatesSpecifier.exe",
                                           "EROPSAltsSpecifierServiceEndpointAddress", StandIn.Url("EROPSAltsSpecifierService"),
                                           "WXDataServiceEndpointAddress", StandIn.Url("WXDataService"),
                                           "CrewBriefingUserServiceEndpointAddress", StandIn.Url("CrewBriefingUserService"))
                Dim installation As New PpsInstallation(program, "secret1")
                Using p = program.Start("timeout", "20 xvfb-run -a mono """ & program.Exe & """ """ & IniFile("KJFK,EGLL") & """")
                    Assert.True(p.WaitForExit(60000), "the specifier was not stopped")
                End Using
                Assert.Equal("KJFK,EGLL", File.ReadAllText(Directory.GetFiles(CommDir, "*.txt").Single()))
            End Using
        End Sub

        ' Runs the form on a message loop of its own thread, with the comm dir of the ini file.
        Private Function OpenForm(ByVal currentList As String) As SpecifyApts
            ValneMexTests.Display.Ensure()
            Using root = Registry.LocalMachine.CreateSubKey(Vendor)
                root.SetValue("CurrentVersion", "8.0")
                root.CreateSubKey("8.0\InstallRoot").SetValue("SharedDataPath", CommDir)
                Using key = root.CreateSubKey("8.0\Common\NAV2\1")
                    key.SetValue("Name", "2401")
                    key.SetValue("ConnectionString", "Data Source=.")
                    key.SetValue("ValidFrom", "2024-01-25")
                    key.SetValue("ValidTo", "2024-02-21")
                End Using
                Using key = root.CreateSubKey("8.0\Common\Border\1")
                    key.SetValue("Name", "World")
                    key.SetValue("ConnectionString", "Data Source=.")
                    key.SetValue("ValidFrom", "2020-01-01")
                End Using
                root.CreateSubKey("Accounts\1").SetValue("Name", "London Air")
                root.CreateSubKey("Accounts\1").SetValue("ICAO_ID", "EKCH")
            End Using
            Registry.CurrentUser.CreateSubKey(Vendor & "\Users").SetValue("CurrentUser", "1")
            Using user = Registry.CurrentUser.CreateSubKey(Vendor & "\Users\1")
                user.SetValue("UserName", "admin1")
                user.SetValue("CurrentAccount", "1")
                user.SetValue("Password", "#" & Convert.ToBase64String(Text.Encoding.UTF8.GetBytes("secret2")))
            End Using
            EApplication.StartApplication(New MManagerFactory())
            EApplicationAccessor.SetApplicationInstance(EApplication.Instance)
            WebServiceFactoryFacade.RegisterEROPSAltsSpecifierService(StandIn.Url("EROPSAltsSpecifierService"))
            WebServiceFactoryFacade.RegisterWXDataService(StandIn.Url("WXDataService"))
            WebServiceFactoryFacade.RegisterCrewBriefingUserService(StandIn.Url("CrewBriefingUserService"))
            ' Mono's first answer of each operation of the stand-in is slow, and the form's calls run
            ' at once: each is asked once before.
            Dim airports As New DataSet()
            airports.Tables.Add().Columns.Add("sAptICAO")
            Using service = WebServiceFactoryFacade.GetEROPSAltsSpecifierService()
                service.Client.GetEROPSAreaNamesFromDB(True, "admin1", "secret2")
                service.Client.LoadAreaAptsCodesAndNames("EGLL", True, "admin1", "secret2")
                service.Client.LoadNOTAMsForAllAptICAOsInAnArea(airports, "admin1", "secret2")
            End Using
            Using service = WebServiceFactoryFacade.GetWXDataService()
                service.Client.LoadWXForAllAptICAOsInAnArea(airports, "admin1", "secret2")
            End Using
            WebServiceFactoryFacade.GetCrewBriefingUserService().GetCBUser("", "")

            Dim form As SpecifyApts = Nothing
            Dim created As New ManualResetEventSlim()
            Dim ui As New Thread(Sub()
                                     form = New SpecifyApts()
                                     form.InitializeCommDir(IniFile(currentList))
                                     AddHandler form.Load, Sub() created.Set()
                                     Application.Run(form)
                                 End Sub) With {.IsBackground = True}
            ui.SetApartmentState(ApartmentState.STA)
            ui.Start()
            Assert.True(created.Wait(30000), "the form did not open")
            Return form
        End Function

        Private Shared Function Control(ByVal form As SpecifyApts, ByVal name As String) As Control
            Return form.Controls.Find(name, True).Single()
        End Function

        Private Shared Function Read(Of T)(ByVal form As SpecifyApts, ByVal value As Func(Of T)) As T
            Return CType(form.Invoke(value), T)
        End Function

        Private Shared Sub WaitForRows(ByVal form As SpecifyApts, ByVal count As Integer)
            For i = 1 To 600
                If Read(form, Function() CType(Control(form, "dgrApts"), DataGridView).Rows.Count) = count Then Return
                Thread.Sleep(100)
            Next
        End Sub

        Private Sub CloseForm(ByVal form As SpecifyApts)
            form.BeginInvoke(New Action(AddressOf form.Close))
            Registry.LocalMachine.DeleteSubKeyTree(Vendor & "\8.0", False)
            Registry.LocalMachine.DeleteSubKeyTree(Vendor & "\Accounts", False)
            Registry.CurrentUser.DeleteSubKeyTree(Vendor & "\Users", False)
        End Sub

        ' J5: an IATA code typed in is looked up by the service and its airport added to the list.
        <Fact>
        Public Sub TypedIataCodeAddsItsAirport()
            Dim form = OpenForm("EGLL")
            Try
                WaitForRows(form, 1)
                form.Invoke(Sub()
                                Control(form, "txtNewAptIATAorICAO").Text = "snn"
                                form.btnAddApt_ActionOf()
                            End Sub)
                WaitForRows(form, 2)
                Assert.Equal({"EGLL", "EINN"}, Read(form, Function() CType(Control(form, "dgrApts"), DataGridView).Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells("ICAO").Value.ToString()).OrderBy(Function(c) c).ToArray()))
                Assert.Equal("EINN SNN Shannon", Read(form, Function() String.Join(" ", {"ICAO", "IATA", "Name"}.Select(Function(c) CType(Control(form, "dgrApts"), DataGridView).Rows.Cast(Of DataGridViewRow).Last().Cells(c).Value))))
            Finally
                CloseForm(form)
            End Try
        End Sub
    End Class
End Namespace
