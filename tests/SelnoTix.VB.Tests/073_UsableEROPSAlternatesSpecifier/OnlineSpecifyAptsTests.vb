Imports System.Windows.Forms
Imports SelnoTix.Foundation.ASWebServices
Imports SelnoTix.VB.Tests.SuitePrograms

Namespace EROPSAlternatesTests
    ' The specifier's window shown on the test's display, online with the EROPS, WX and crew-briefing
    ' user services of a stand-in back-end of its own, for a flight's ini (current list EGLL,KJFK), on
    ' the installation that the application is started on (account London Air, user LONanna, whom the
    ' back-end's users make a company-settings admin). Each test runs on a thread of its own within
    ' two minutes.
    <Collection(FastroutingSharedData.InstalledSuite.Name)>
    Public Class OnlineSpecifyAptsTests
        Implements IClassFixture(Of BackEnd)

        Public Sub New(ByVal backEnd As BackEnd)
            backEnd.AddUser("LONanna", "pw", "London Air", "Lena", "Olsen", "false", "true", "Ops")
            ValneMexTests.Display.Ensure()
            WebServiceFactoryFacade.RegisterEROPSAltsSpecifierService(backEnd.Url("EROPSAltsSpecifierService"))
            WebServiceFactoryFacade.RegisterWXDataService(backEnd.Url("WXDataService"))
            WebServiceFactoryFacade.RegisterCrewBriefingUserService(backEnd.Url("CrewBriefingUserService"))
        End Sub

        Friend Shared Function Member(Of T)(ByVal form As Object, ByVal name As String) As T
            Return CType(form.GetType().GetProperty(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance).GetValue(form), T)
        End Function

        Friend Shared Function ICAOs(ByVal form As Form) As String()
            Return Member(Of DataGridView)(form, "dgrApts").Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells("ICAO").Value)).ToArray()
        End Function

        ' Runs the test's steps on a thread of its own (a form's thread, with the service replies and
        ' a dialog answerer) and fails when they have not ended within two minutes.
        Friend Shared Sub TimeBoxed(ByVal steps As Action(Of ServiceReplies, Dialogs))
            Dim failure As Exception = Nothing
            Dim thread As New Threading.Thread(Sub()
                                                   Try
                                                       Using replies As New ServiceReplies(), errors As New Dialogs()
                                                           steps(replies, errors)
                                                           Assert.True(errors.Seen.Count = 0, String.Join(Environment.NewLine, errors.Seen))
                                                       End Using
                                                   Catch ex As Exception
                                                       failure = ex
                                                   End Try
                                               End Sub) With {.IsBackground = True}
            thread.SetApartmentState(Threading.ApartmentState.STA)
            thread.Start()
            Assert.True(thread.Join(120000), "the steps did not end within two minutes")
            If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
        End Sub

        ' The window as PPS opens it for the flight, once the current list's WX and NOTAMs are shown
        ' (without a current list: once the list is found missing and no area is chosen).
        Private Shared Function Open(ByVal replies As ServiceReplies, ByVal flight As String, Optional ByVal withList As Boolean = True) As UsableEROPSAlternatesSpecifier.SpecifyApts
            Directory.CreateDirectory(flight)
            File.WriteAllLines(Path.Combine(flight, "flt.ini"), {"OUTPUTDIR;" & flight, If(withList, "CURRENTAPTLIST;EGLL,KJFK", "")})
            Dim form As New UsableEROPSAlternatesSpecifier.SpecifyApts()
            form.InitializeCommDir(Path.GetDirectoryName(flight) & "/C:\flt.ini")
            form.Show()
            If withList Then
                replies.RunUntil(Function() Member(Of RichTextBox)(form, "rtxWXBody").Text.Contains("KJFK") AndAlso
                                     Member(Of RichTextBox)(form, "rtxNOTAMsBody").Text.Contains("KJFK"), "the current list's WX and NOTAMs")
            Else
                replies.RunUntil(Function() Member(Of ComboBox)(form, "ddlEROPSArea").Text = "[ None ]" AndAlso Member(Of Button)(form, "btnManageAreas").Enabled, "no area")
            End If
            Return form
        End Function

        Private Shared Sub WithFlight(ByVal steps As Action(Of ServiceReplies, Dialogs, String))
            Dim flight = Path.Combine(Path.GetTempPath(), "p073", Guid.NewGuid().ToString("N"), "C:")
            Try
                TimeBoxed(Sub(replies, errors) steps(replies, errors, flight))
            Finally
                If Directory.Exists(flight) Then Directory.Delete(Path.GetDirectoryName(flight), True)
            End Try
        End Sub

        ' The current list of the flight is loaded with the METAR, TAF and NOTAMs of each of
        ' its airports under the airport's heading; the user's company-settings admin right opens
        ' "Manage areas".
        <Fact>
        Public Sub CurrentListShowsWXAndNOTAMsAndAdminManagesAreas()
            WithFlight(Sub(replies, errors, flight)
                           Dim form = Open(replies, flight)
                           Try
                               Assert.Equal({"EGLL", "KJFK"}, ICAOs(form))
                               Dim wx = Member(Of RichTextBox)(form, "rtxWXBody").Text
                               Assert.Contains("EGLL /  - " & vbLf & vbLf & "EGLL 150050Z 22015G25KT", wx.Replace(vbCr, ""))
                               Assert.Contains("TAF EGLL 142300Z", wx)
                               Dim notams = Member(Of RichTextBox)(form, "rtxNOTAMsBody").Text.Replace(vbCr, "")
                               Assert.Contains("EGLL /  - " & vbLf & vbLf & "A0567/26 ILS RWY 27L U/S", notams)
                               Assert.Contains("KJFK /  - " & vbLf & vbLf & "A0890/26 RWY 04L/22R CLSD", notams)
                               Assert.True(Member(Of Button)(form, "btnManageAreas").Enabled)
                           Finally
                               form.Dispose()
                           End Try
                       End Sub)
        End Sub

        ' For a flight without a current list, an area of the account (kept by the service) chosen
        ' in the list shows its airports with their IATA codes and names, none ticked usable yet.
        <Fact>
        Public Sub ChosenAreaListsItsAirports()
            WithFlight(Sub(replies, errors, flight)
                           Dim user = SelnoTix.Legacy.PPS2CBSettings.GetCurrentUser()
                           Using service = WebServiceFactoryFacade.GetEROPSAltsSpecifierService()
                               If Not service.GetEROPSAreaNamesFromDB(False, user).Tables(0).Select("AreaName='North Atlantic'").Any() Then service.InsertAreaNameInDB("North Atlantic", user)
                               service.UpdateAreaNameAptsInDB("North Atlantic", "BIKF>CYQX", user)
                           End Using
                           Dim form = Open(replies, flight, False)
                           Try
                               Dim areas = Member(Of ComboBox)(form, "ddlEROPSArea")
                               areas.SelectedValue = "North Atlantic"
                               replies.RunUntil(Function() ICAOs(form).Contains("CYQX"), "the area's airports")
                               Dim rows = Member(Of DataGridView)(form, "dgrApts").Rows.Cast(Of DataGridViewRow)().ToList()
                               Assert.Equal({"BIKF KEF Keflavik False", "CYQX YQX Gander False"},
                                            rows.Select(Function(r) String.Join(" ", r.Cells("ICAO").Value, r.Cells("IATA").Value, r.Cells("Name").Value, CBool(r.Cells("Usable").Value))).ToArray())
                           Finally
                               form.Dispose()
                           End Try
                       End Sub)
        End Sub

        ' An IATA code typed in is looked up and its airport added to the list; a code of other
        ' characters is refused with a message.
        <Fact>
        Public Sub TypedAirportIsLookedUpAndAdded()
            WithFlight(Sub(replies, errors, flight)
                           Dim form = Open(replies, flight)
                           Try
                               Dim code = Member(Of TextBox)(form, "txtNewAptIATAorICAO")
                               code.Text = "snn"
                               form.btnAddApt_ActionOf()
                               replies.RunUntil(Function() ICAOs(form).Contains("EINN"), "the added airport")
                               Assert.Equal({"EGLL", "EINN", "KJFK"}, ICAOs(form).OrderBy(Function(c) c).ToArray())
                               Assert.Equal("", code.Text)

                               code.Text = "EG1L"
                               form.btnAddApt_ActionOf()
                               Assert.Equal(1, errors.Seen.Count)
                               errors.Seen.Clear()
                           Finally
                               form.Dispose()
                           End Try
                       End Sub)
        End Sub
        ' In the area manager a new area is added to the account's areas and chosen; an airport
        ' typed in is looked up and added, and Apply stores the area's airports with the service and
        ' tells the specifier's window (its hidden label) the area it changed.
        <Fact>
        Public Sub ManagerAddsAnAreaWithItsAirports()
            TimeBoxed(Sub(replies, errors)
                          ' No area chosen in the specifier: the dialog gets its empty text as the active area.
                          Dim manager As New UsableEROPSAlternatesSpecifier.ManageEROPSAreas() With {.ActiveArea = ""}
                          Try
                              manager.Show()
                              Dim areas = Member(Of ComboBox)(manager, "ddlEROPSArea")
                              replies.RunUntil(Function() areas.DataSource IsNot Nothing, "the area names")
                              Member(Of TextBox)(manager, "txtNewAreaName").Text = "Azores"
                              manager.btnAddNewArea_ActionOf()
                              replies.RunUntil(Function() areas.Text = "Azores", "the new area")

                              Member(Of TextBox)(manager, "txtNewAptIATAorICAO").Text = "TER"
                              manager.btnAddApt_ActionOf()
                              replies.RunUntil(Function() ICAOs(manager).Contains("LPLA"), "the added airport")
                              Member(Of Button)(manager, "btnApply").PerformClick()
                              Dim user = SelnoTix.Legacy.PPS2CBSettings.GetCurrentUser()
                              replies.RunUntil(Function()
                                                   Using service = WebServiceFactoryFacade.GetEROPSAltsSpecifierService()
                                                       Return service.GetEROPSAreaAptICAOsFromDB("Azores", user) = "LPLA"
                                                   End Using
                                               End Function, "the area's airports kept by the service")
                              Dim forms = GetType(UsableEROPSAlternatesSpecifier.SpecifyApts).Assembly.GetType("UsableEROPSAlternatesSpecifier.My.MyProject").GetProperty("Forms", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing)
                              Dim specifier = CType(forms.GetType().GetProperty("SpecifyApts").GetValue(forms), Form)
                              Assert.Equal("Azores", Member(Of Label)(specifier, "lblManageEROPSAreas_AreaNameChange_ValueOfAnyLastChange").Text)
                          Finally
                              manager.Dispose()
                          End Try
                      End Sub)
        End Sub

        ' The module's helpers: a result that says the credentials were rejected (the marker
        ' text in a one-row table or alone, or -99) is told in a message, other results are not; an
        ' airport code passes only of letters A-Z; the grid's table has the columns of its mode.
        <Fact>
        Public Sub ModuleHelpersTellRejectionsAndCheckCodes()
            TimeBoxed(Sub(replies, errors)
                          Dim main = GetType(UsableEROPSAlternatesSpecifier.SpecifyApts).Assembly.GetType("UsableEROPSAlternatesSpecifier.Main")
                          Dim [call] = Function(name As String, args As Object()) main.GetMethod(name).Invoke(Nothing, args)
                          Dim rejected As New DataSet()
                          rejected.Tables.Add().Columns.Add("Result")
                          rejected.Tables(0).Rows.Add("[ Web service rejected user credentials ]")
                          [call]("CheckForWSUserCredentialsRejectionInfo_DS", {rejected})
                          [call]("CheckForWSUserCredentialsRejectionInfo_Str", {"[ Web service rejected user credentials ]"})
                          [call]("CheckForWSUserCredentialsRejectionInfo_Int", {-99})
                          [call]("CheckForWSUserCredentialsRejectionInfo_Str", {"EGLL>KJFK"})
                          [call]("CheckForWSUserCredentialsRejectionInfo_Int", {1})
                          replies.RunUntil(Function() errors.Seen.Count >= 3, "the messages")
                          Assert.Equal(3, errors.Seen.Count)
                          Assert.All(errors.Seen, Sub(m) Assert.StartsWith("Invalid User Credentials - PPS ETOPS Alternates Specifier: User credentials were rejected.", m))
                          errors.Seen.Clear()

                          Assert.True(CBool([call]("CheckForInvalidAptCodeChars", {"ekch"})))
                          Assert.False(CBool([call]("CheckForInvalidAptCodeChars", {"EK1H"})))
                          Dim columns = Function(args As Object()) CType([call]("CreateDataTable", args), DataTable).Columns.Cast(Of DataColumn)().Select(Function(c) c.ColumnName).ToArray()
                          Assert.Equal({"Usable", "IATA", "ICAO", "Name", "AptHeading"}, columns({True, False, False}))
                          Assert.Equal({"Usable", "ICAO"}, columns({True, False, True}))
                      End Sub)
        End Sub

        ' The menu's About shows the product with its version.
        <Fact>
        Public Sub AboutBoxShowsTheVersion()
            TimeBoxed(Sub(replies, errors)
                          Using form As New UsableEROPSAlternatesSpecifier.SpecifyApts()
                              form.ShowAboutDialog()
                          End Using
                          Assert.Single(errors.Seen)
                          Assert.Matches("^About .*: PPS ETOPS Alternates Specifier\s+Version \d+\.\d+", errors.Seen(0))
                          errors.Seen.Clear()
                      End Sub)
        End Sub
    End Class
End Namespace
