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
    ' copy of users.txt gets them in that form. The application runs on the installation of the
    ' Fastrouting tests, as Form1 starts it on a PPS installation (the print reads its folders).
    <Collection(FastroutingSharedData.InstalledSuite.Name)>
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
            backEnd.AddUser(name, legacy.Password, ppsName, "A", "B", "false", "false", "Ops")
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

        ' The live flight plans of the user's account; the test tab lists those in validation mode.
        <Fact>
        Public Sub ListsTheAccountsLiveAndTestFlightPlans()
            Dim viewer = Open()
            Assert.Equal({"DEM101", "DLH400"}, Listed(viewer))
            Dim tabs = Field(Of TabControl)(viewer, "TabControl1")
            tabs.SelectedTab = Field(Of TabPage)(viewer, "tabTest")
            Application.DoEvents()
            Assert.Equal({"DEM202"}, Listed(viewer))
        End Sub

        ' The messages of the selected flight, and the help text of a message type.
        <Fact>
        Public Sub SelectedFlightShowsItsMessageHistory()
            Dim viewer = Open()
            [Select](viewer, "DEM101")
            Assert.Contains("Flight: DEM101-EKCH1230-ESSA", Field(Of Label)(viewer, "lblMessages").Text)
            Dim messages = CType(Field(Of Janus.Windows.GridEX.GridEX)(viewer, "MessageGrid").DataSource, IEnumerable(Of FPLMessage)).ToList()
            Assert.Contains(messages, Function(m) m.Type = "FPL" AndAlso m.Text.StartsWith("(FPL-DEM101"))
            Assert.Contains(messages, Function(m) m.Type = "ACK")
        End Sub

        ' The route copied from a flight plan whose speed is a Mach number and whose closing
        ' bracket stands on a line of its own.
        <Fact>
        Public Sub CopiesTheRouteOfAMachFlightPlan()
            File.AppendAllText(Path.Combine(StandIn.DataFolder, "amexsy_messages.txt"), "9201;2;FPL;EUCHZMFP;2026-12-15T09:30:00Z;OUT;(FPL-DEM202-IN\n-B738/M-SDFG/LB1\n-ESSA1600\n-M079F330 DCT ARS DCT\n-ENGM0050\n-DOF/261215\n)" & Environment.NewLine)
            Dim viewer = Open()
            Field(Of TabControl)(viewer, "TabControl1").SelectedTab = Field(Of TabPage)(viewer, "tabTest")
            Application.DoEvents()
            [Select](viewer, "DEM202")
            Dim messages = Field(Of Janus.Windows.GridEX.GridEX)(viewer, "MessageGrid")
            messages.SelectedItems.Clear()
            messages.SelectedItems.Add(messages.GetRows().First(Function(r) CStr(r.Cells("Text").Value).Contains("-M079F330")).Position)
            Using errors As New Dialogs()
                Assert.Equal("DCT ARS DCT", CStr([Call](viewer, "GetRouteFromSelectedMessage")))
            End Using
        End Sub

        ' CNL for the selected flight, confirmed in its readable form, goes in that form to the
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

        ' DLA with the new EOBT typed in the dialog; nothing is sent when the dialog is cancelled.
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

        ' A flight marked as needing action is saved with its mark.
        <Fact>
        Public Sub MarkedFlightIsSavedAsNeedingAction()
            Dim viewer = Open()
            [Select](viewer, "DEM101")
            [Call](viewer, "MarkFPLActionNeeded", 1, 1)
            Assert.Contains("1;1;", File.ReadAllText(StandIn.Record("amexsy_actions.txt")))
        End Sub

        ' The account menu lists the users to choose from, the current one checked; the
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

        ' A flight found by its ATC id; the complete message list of that id.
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

        ' The printed message list keeps the whole text of its last message.
        <Fact>
        Public Sub CompleteMessageListPrintKeepsTheLastMessage()
            Dim viewer = Open()
            [Select](viewer, "DLH400")
            [Call](viewer, "CompleteMsgListToolStripMenuItem_Click", Nothing, EventArgs.Empty)
            Using list = Application.OpenForms.OfType(Of ValmeTo.AMEXSYMessageList)().Single()
                Control(Of CheckBox)(list, "chkShowArchived").Checked = True
                Dim messages = CType(Field(Of BindingSource)(list, "ClsFPLMessageBindingSource").DataSource, List(Of FPLMessage))
                Assert.Contains(messages, Function(m) m.Type = "CHG")
                Assert.EndsWith(messages.Last().Text, CStr([Call](list, "GetAMEXSYHistoryText")))
            End Using
        End Sub

        Private Shared Function Control(Of T As Windows.Forms.Control)(ByVal dialog As Form, ByVal name As String) As T
            Return CType(dialog.Controls.Find(name, True).Single(), T)
        End Function

        ' CHG for the selected flight: item 18 of its last FPL, edited in the dialog, goes after
        ' the confirmation to the addresses of its FPL.
        <Fact>
        Public Sub ChangeSendsChgWithTheEditedItem18()
            Dim viewer = Open()
            [Select](viewer, "DEM101")
            Using answers As New Dialogs(Function(dialog)
                                             If TypeOf dialog Is ValmeTo.AMEXSYCHGMsg Then
                                                 Dim item18 = Control(Of TextBox)(dialog, "txtRmkField18")
                                                 Assert.Contains("DOF/261215", item18.Text)
                                                 item18.Text &= " RMK/NEW CREW"
                                             End If
                                             Return False
                                         End Function)
                [Call](viewer, "ChangeSelectedFlights")
                Assert.Contains(answers.Seen, Function(s) s.StartsWith("Send Change message(s)"))
            End Using
            Assert.Contains(Sent(), Function(l) l.Contains(";1;CHG;EUCHZMFP EKCHZPZX;") AndAlso l.Contains(";(CHG-DEM101-EKCH1230-ESSA-DOF/261215-18/PBN/") AndAlso l.EndsWith(" RMK/NEW CREW)"))
        End Sub

        ' CNL and refile of the test flight: the CNL goes first; the FPL with the EOBT of the
        ' dialog follows once the minute after the CNL has passed, and the new EOBT is kept.
        <Fact>
        Public Sub CancelAndRefileSendsCnlThenTheNewFpl()
            Dim viewer = Open()
            Field(Of TabControl)(viewer, "TabControl1").SelectedTab = Field(Of TabPage)(viewer, "tabTest")
            Application.DoEvents()
            [Select](viewer, "DEM202")
            Using answers As New Dialogs(Function(dialog)
                                             If TypeOf dialog Is ValmeTo.AMEXSYNewEOBT Then
                                                 ' typed in: the preview follows the text
                                                 Dim eobt = Control(Of MaskedTextBox)(dialog, "txtNewEOBT")
                                                 eobt.Text = "1715"
                                                 [Call](eobt, "OnTextChanged", EventArgs.Empty)
                                             End If
                                             Return False
                                         End Function)
                [Call](viewer, "CancelRefileSelectedFlights")
                Dim progress = Application.OpenForms.OfType(Of ValmeTo.AMEXSYCNLRefile)().Single()
                Dim deadline = Now.AddSeconds(150)
                While Not Sent().Any(Function(l) l.Contains(";2;FPL;")) AndAlso Now < deadline
                    Application.DoEvents()
                    Threading.Thread.Sleep(100)
                End While
                progress.Close()
            End Using
            ' The windows are put away here, on their thread: after the wait the class's Dispose
            ' may run on another one.
            Dispose()
            m_Opened.Clear()
            Dim cnl = Array.FindIndex(Sent(), Function(l) l.Contains(";2;CNL;EUCHZMFP;") AndAlso l.EndsWith(";(CNL-DEM202-ESSA1600-ENGM-DOF/261215)"))
            Dim fpl = Array.FindIndex(Sent(), Function(l) l.Contains(";2;FPL;EUCHZMFP;") AndAlso l.Contains(";(FPL-DEM202-IN\n-B738/M-SDFG/LB1\n-ESSA1715\n"))
            Assert.True(cnl >= 0 AndAlso fpl > cnl, String.Join(Environment.NewLine, Sent()))
            Assert.Contains("2;1715;", File.ReadAllText(StandIn.Record("amexsy_eobt.txt")))
        End Sub

        ' The new EOBT of a refile that lies more than two hours back on the plan's date is taken
        ' as the next day, so the refiled plan gets the next day's DOF.
        <Fact>
        Public Sub RefileEobtTakenAsTheNextDayGetsTheNextDof()
            Dim dof = Date.UtcNow.Date.AddDays(-1)
            Using dialog As New ValmeTo.AMEXSYNewEOBT With {.FPL = New FPLListItem With {.ATCId = "DEM202", .ATCDep = "ESSA", .ATCTime = "0500", .ATCDest = "ENGM", .ATCDOF = dof}}, answers As New Dialogs()
                Control(Of MaskedTextBox)(dialog, "txtNewEOBT").Text = "0300"
                Dim preview = Control(Of TextBox)(dialog, "txtFPLPreview")
                preview.Text = "(FPL-DEM202-IN" & vbCrLf & "-ESSA0500" & vbCrLf & "-DOF/" & dof.ToString("yyMMdd") & ")"
                dialog.UpdateFPLPreview()
                Assert.EndsWith("-DOF/" & dof.AddDays(1).ToString("yyMMdd") & ")", preview.Text)
                Assert.Equal(1, dialog.DayAdd)
            End Using
        End Sub

        ' The FPL resent to its address after the question whether it goes there again.
        <Fact>
        Public Sub ResendSendsTheFplAgain()
            Dim viewer = Open()
            [Select](viewer, "DLH400")
            ' The dialog is seen while its Load asks whether the FPL goes there again; it is
            ' confirmed once it is shown.
            Using answers As New Dialogs(Function(dialog)
                                             If Not TypeOf dialog Is ValmeTo.AMEXSYResendFPL Then Return False
                                             If Control(Of TextBox)(dialog, "txtTo").Text = "" Then
                                                 AddHandler dialog.Shown, Sub() dialog.BeginInvoke(New Action(Sub() Dialogs.Press(dialog, "OK")))
                                                 Return True
                                             End If
                                             Return False
                                         End Function)
                [Call](viewer, "ResendSelectedFPLs")
                Assert.Contains(answers.Seen, Function(s) s.StartsWith("Resend FPL: This message has already been sent to this address"))
                Assert.Contains(answers.Seen, Function(s) s.StartsWith("Resend FPL message: "))
            End Using
            Assert.Contains(Sent(), Function(l) l.Contains(";4711;FPL;EDDFZPZX;") AndAlso l.Contains(";(FPL-DLH400-IS\n") AndAlso l.Contains("REG/DAIBA EET/EDWW0030"))
        End Sub

        ' The Print preview button prints the history of each selected flight, its messages with
        ' their times, a page of its own each: 016's creator writes the PDF into My Documents\PPSToPdf
        ' (under Mono the HOME that the process started with), then opens it in the default reader,
        ' which Mono 6.8 can't start here, so the program tells of an unknown launch error.
        <Fact>
        Public Sub HistoryPrintIsAPdfWithAPagePerFlight()
            Dim viewer = Open()
            [Select](viewer, "DEM101")
            Grid(viewer).SelectedItems.Add(Grid(viewer).GetRows().First(Function(r) CStr(r.Cells("ATCId").Value) = "DLH400").Position)
            Dim folder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "PPSToPdf")
            Dim made = Not Directory.Exists(folder)
            Dim before = If(made, New String() {}, Directory.GetFiles(folder))
            Try
                Using errors As New Dialogs()
                    Field(Of Button)(viewer, "btnPrintPreview").PerformClick()
                    Assert.Equal("PPSToPdf - Pdf File Launch Error: An unknown pdf file launch error occurred", String.Join(Environment.NewLine, errors.Seen))
                End Using
                Using doc = UglyToad.PdfPig.PdfDocument.Open(Directory.GetFiles(folder).Except(before).Single())
                    Assert.Equal(2, doc.NumberOfPages)
                    Assert.Contains("15-12-2026 09:00", doc.GetPage(1).Text)
                    Assert.Contains("(FPL-DEM101", doc.GetPage(1).Text)
                    Assert.Contains("(FPL-DLH400", doc.GetPage(2).Text)
                End Using
            Finally
                If Directory.Exists(folder) Then
                    For Each written In Directory.GetFiles(folder).Except(before)
                        File.Delete(written)
                    Next
                    If made Then Directory.Delete(folder)
                End If
            End Try
        End Sub

        ' After a change of the display settings a window that is no longer on the display it
        ' was last on moves to the top-left corner of the first screen, whose name is kept.
        <Fact>
        Public Sub WindowMovesToTheFirstScreenWhenItsDisplayIsGone()
            Dim settings = CType(GetType(ValmeTo.Form1).Assembly.GetType("ValmeTo.My.MySettings").GetProperty("Default").GetValue(Nothing), System.Configuration.SettingsBase)
            Using window As New ValmeTo.Form1 With {.StartPosition = FormStartPosition.Manual, .Location = New Drawing.Point(300, 200)}, errors As New Dialogs()
                settings("CurrentDisplay") = "gone"
                [Call](window, "SystemEvents_DisplaySettingsChanged", Nothing, EventArgs.Empty)
                Assert.True(errors.Seen.Count = 0, String.Join(Environment.NewLine, errors.Seen))
                Assert.Equal(Screen.AllScreens.First().Bounds.Location, window.Location)
                Assert.Equal(Screen.FromControl(window).DeviceName, settings("CurrentDisplay"))
            End Using
        End Sub
    End Class
End Namespace
