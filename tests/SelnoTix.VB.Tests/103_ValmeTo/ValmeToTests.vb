Imports System.Reflection
Imports System.Windows.Forms
Imports SelnoTix.Foundation.ASWebServices
Imports SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference
Imports SelnoTix.Utility.ASIoUtility
Imports SelnoTix.VB.Tests.SuitePrograms

Namespace ValmeToTests
    ' The AMEXSY message monitor (the ValmeTo control that Form1 hosts once the AMEXSY licence is
    ' granted, so these tests start behind that check) on the display of the tests, with the AMEXSY
    ' service of a stand-in back-end of its own. Its users are accounts PPS-DEMO and PPS-CARGO;
    ' their passwords go to the service as the legacy user gives them (Base64), so the back-end's
    ' copy of users.txt gets them in that form.
    <Collection("SuitePrograms")>
    Public Class ValmeToTests
        Implements IClassFixture(Of BackEnd), IDisposable

        Private ReadOnly StandIn As BackEnd
        Private ReadOnly Demo As SelnoTix.Legacy.LegacyPPSUser
        Private ReadOnly Cargo As SelnoTix.Legacy.LegacyPPSUser
        Private ReadOnly m_Opened As New List(Of ValmeTo.ValmeTo)

        Public Sub New(ByVal backEnd As BackEnd)
            StandIn = backEnd
            Demo = User(backEnd, 1, "amexsy1", "PPS-DEMO")
            Cargo = User(backEnd, 2, "amexsy2", "PPS-CARGO")
            ValneMexTests.Display.Ensure()
            ' Mono's WCF client hands its reply on to the thread's synchronization context, which a
            ' form would make the blocked test thread's own: the calls run without one, as on a
            ' program's own start before its first form.
            WindowsFormsSynchronizationContext.AutoInstall = False
            Threading.SynchronizationContext.SetSynchronizationContext(Nothing)
            SelnoTix.Legacy.Connectivity.Network.IsConnected = True
            WebServiceFactoryFacade.RegisterAMEXSYService(backEnd.Url("AMEXSYService"))
        End Sub

        Private Shared Function User(ByVal backEnd As BackEnd, ByVal id As Integer, ByVal name As String, ByVal ppsName As String) As SelnoTix.Legacy.LegacyPPSUser
            Dim account As New SelnoTix.Legacy.LegacyPPSAccount(id, "EKCH", True, ppsName, New ASDirectory(Path.GetTempPath()))
            Dim legacy As New SelnoTix.Legacy.LegacyPPSUser(id, name, "pw-" & name, account, True)
            Dim users = Path.Combine(backEnd.DataFolder, "users.txt")
            If Not File.ReadAllText(users).Contains(name & ";") Then
                File.AppendAllText(users, Environment.NewLine & name & ";" & legacy.Password & ";" & ppsName & ";A;B;false;false;Ops" & Environment.NewLine)
            End If
            Return legacy
        End Function

        ' The control in a window, as Form1 loads it: the current user and the users to choose from;
        ' then the list of any period.
        Private Function Open(ByVal ParamArray others As ASInterfaces.UserInterfaces.IUser()) As ValmeTo.ValmeTo
            Dim viewer As New ValmeTo.ValmeTo()
            m_Opened.Add(viewer)
            viewer.CurrentUser = Demo
            Dim users As New List(Of ASInterfaces.UserInterfaces.IUser) From {Demo}
            users.AddRange(others)
            viewer.ValidUsers = users
            Dim window As New Form With {.Width = 900, .Height = 600}
            viewer.Dock = DockStyle.Fill
            window.Controls.Add(viewer)
            Using errors As New Dialogs()
                window.Show()
                Application.DoEvents()
                Dim anyPeriod = Field(Of LinkLabel)(viewer, "LnkAnyPeriod")
                [Call](viewer, "Period_LinkClicked", anyPeriod, Nothing)
                Assert.True(errors.Seen.Count = 0, String.Join(Environment.NewLine, errors.Seen))
            End Using
            Return viewer
        End Function

        ' The monitors' refresh timers stop and their windows are hidden (not disposed: disposing
        ' saves the grid layout in the user's application data).
        Public Sub Dispose() Implements IDisposable.Dispose
            For Each viewer In m_Opened
                For Each timer In viewer.GetType().GetFields(BindingFlags.NonPublic Or BindingFlags.Instance).Where(Function(f) f.FieldType Is GetType(Timer))
                    CType(timer.GetValue(viewer), Timer)?.Stop()
                Next
                viewer.FindForm()?.Hide()
            Next
        End Sub

        Private Shared Function Field(Of T)(ByVal target As Object, ByVal name As String) As T
            Dim member = target.GetType().GetField("_" & name, BindingFlags.NonPublic Or BindingFlags.Instance)
            If member Is Nothing Then member = target.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance)
            Return CType(member.GetValue(target), T)
        End Function

        Private Shared Function [Call](ByVal target As Object, ByVal name As String, ByVal ParamArray args As Object()) As Object
            Try
                Return target.GetType().GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).Invoke(target, args)
            Catch ex As TargetInvocationException
                Throw ex.InnerException
            End Try
        End Function

        Private Shared Function Grid(ByVal viewer As ValmeTo.ValmeTo) As Janus.Windows.GridEX.GridEX
            Return Field(Of Janus.Windows.GridEX.GridEX)(viewer, "FPLGrid")
        End Function

        Private Shared Function Listed(ByVal viewer As ValmeTo.ValmeTo) As String()
            Return Grid(viewer).GetRows().Select(Function(r) CStr(r.Cells("ATCId").Value)).OrderBy(Function(s) s).ToArray()
        End Function

        Private Shared Sub [Select](ByVal viewer As ValmeTo.ValmeTo, ByVal atcId As String)
            Dim row = Grid(viewer).GetRows().First(Function(r) CStr(r.Cells("ATCId").Value) = atcId)
            Grid(viewer).SelectedItems.Clear()
            Grid(viewer).SelectedItems.Add(row.Position)
            Application.DoEvents()
        End Sub

        Private Function Sent() As String()
            Dim record = StandIn.Record("amexsy_messages.txt")
            Return If(File.Exists(record), File.ReadAllLines(record), New String() {})
        End Function

        ' J3: the live flight plans of the user's account; the test tab lists those in validation mode.
        <Fact>
        Public Sub ListsTheAccountsLiveAndTestFlightPlans()
            Dim viewer = Open()
            Assert.Equal({"DEM101", "DLH400"}, Listed(viewer))
            Dim tabs = Field(Of TabControl)(viewer, "TabControl1")
            tabs.SelectedTab = Field(Of TabPage)(viewer, "tabTest")
            Application.DoEvents()
            Assert.Equal({"DEM202"}, Listed(viewer))
        End Sub

        ' J4: the messages of the selected flight, and the help text of a message type.
        <Fact>
        Public Sub SelectedFlightShowsItsMessageHistory()
            Dim viewer = Open()
            [Select](viewer, "DEM101")
            Assert.Contains("Flight: DEM101-EKCH1230-ESSA", Field(Of Label)(viewer, "lblMessages").Text)
            Dim messages = CType(Field(Of Janus.Windows.GridEX.GridEX)(viewer, "MessageGrid").DataSource, IEnumerable(Of FPLMessage)).ToList()
            Assert.Contains(messages, Function(m) m.Type = "FPL" AndAlso m.Text.StartsWith("(FPL-DEM101"))
            Assert.Contains(messages, Function(m) m.Type = "ACK")
        End Sub

        ' J5: CNL for the selected flight, confirmed in its readable form, goes in that form to the
        ' addresses its FPL went to.
        <Fact>
        Public Sub CancelSendsCnlToTheFlightPlansAddresses()
            Dim viewer = Open()
            [Select](viewer, "DLH400")
            Using answers As New Dialogs()
                [Call](viewer, "CancelSelectedFlights")
                Assert.Contains(answers.Seen, Function(s) s.StartsWith("Send Cancel message(s)"))
            End Using
            Assert.Contains(Sent(), Function(l) l.Contains(";4711;CAN;EDDFZPZX;") AndAlso l.Contains(";Cancel flight DLH400 from EDDF at 0800 to EDDB"))
        End Sub

        ' J6: DLA with the new EOBT typed in the dialog; nothing is sent when the dialog is cancelled.
        <Fact>
        Public Sub DelaySendsDlaWithTheNewTime()
            Dim viewer = Open()
            [Select](viewer, "DEM101")
            Using answers As New Dialogs(Function(dialog)
                                             If TypeOf dialog Is ValmeTo.AMEXSYNewEOBT Then
                                                 Dialogs.Find(Of MaskedTextBox)(dialog).Single().Text = "1400"
                                             End If
                                             Return False
                                         End Function)
                [Call](viewer, "DelaySelectedFlights")
            End Using
            Assert.Contains(Sent(), Function(l) l.Contains(";1;DLA;EUCHZMFP EKCHZPZX;") AndAlso l.EndsWith("(DLA-DEM101-EKCH1400-ESSA-DOF/261215)"))

            Dim before = Sent().Length
            Using answers As New Dialogs(Function(dialog)
                                             Dialogs.Press(dialog, "Cancel")
                                             Return True
                                         End Function)
                [Call](viewer, "DelaySelectedFlights")
            End Using
            Assert.Equal(before, Sent().Length)
        End Sub

        ' J12: a flight marked as needing action is saved with its mark.
        <Fact>
        Public Sub MarkedFlightIsSavedAsNeedingAction()
            Dim viewer = Open()
            [Select](viewer, "DEM101")
            [Call](viewer, "MarkFPLActionNeeded", 1, 1)
            Assert.Contains("1;1;", File.ReadAllText(StandIn.Record("amexsy_actions.txt")))
        End Sub

        ' J2, J10: the account menu lists the users to choose from, the current one checked; the
        ' crew-briefing flights of the account without a flight plan show the warning link.
        ' Unchecking the account takes its flights and that warning away.
        <Fact>
        Public Sub AccountMenuChoosesTheAccountsShown()
            Dim viewer = Open(Cargo)
            Dim accounts = Field(Of ToolStripMenuItem)(viewer, "AccountsToolStripMenuItem")
            Dim link = Field(Of LinkLabel)(viewer, "lnkFlightsNotFiled")
            Assert.Equal({"EKCH amexsy1", "EKCH amexsy2"}, accounts.DropDownItems.Cast(Of ToolStripMenuItem)().Select(Function(i) i.Text).ToArray())
            Assert.Equal({True, False}, accounts.DropDownItems.Cast(Of ToolStripMenuItem)().Select(Function(i) i.Checked).ToArray())
            Assert.True(link.Visible, "PPS-DEMO has a crew-briefing flight without flight plan")

            Dim demoItem = CType(accounts.DropDownItems(0), ToolStripMenuItem)
            demoItem.Checked = False
            [Call](viewer, "AccountClicked", demoItem, EventArgs.Empty)
            Assert.Empty(Listed(viewer))
            Assert.False(link.Visible)
            Assert.Equal("AMEXSY - none selected account!", viewer.Parent.Text)
        End Sub

        ' J11: a flight found by its ATC id; the complete message list of that id.
        <Fact>
        Public Sub FindsAFlightByItsAtcId()
            Dim viewer = Open()
            [Call](viewer, "FindFPLByArcId", "dlh400")
            Dim found = Grid(viewer).SelectedItems(0).GetRow()
            Assert.Equal("DLH400", CStr(found.Cells("ATCId").Value))
            Using service = WebServiceFactoryFacade.GetAMEXSYService()
                Assert.Contains(service.GetMsgsForArcId(Demo, "DLH400", True, New Date(2024, 1, 1)), Function(m) m.Type = "FPL")
            End Using
        End Sub
    End Class
End Namespace
