Imports RouteTester
Imports SelnoTix.Domain.ServiceInterfaces.Entity
Imports SelnoTix.Foundation.ASWebServices
Imports SelnoTix.Foundation.ASWebServices.FlightPlanValidationAndRouteAssistanceServiceReference
Imports SelnoTix.Legacy.Navigation
Imports SelnoTix.Legacy.NavItems
Imports SelnoTix.VB.Tests.MapTests
Imports System.Windows.Forms

Namespace RouteTesterTests
    ' The route tester on the NAV2 data set of MapNav2; the flight-plan validation service of the
    ' stand-in back-end checks the messages.
    Public Class RouteTesterTests
        Implements IClassFixture(Of SuitePrograms.BackEnd)

        Private ReadOnly m_BackEnd As SuitePrograms.BackEnd

        Public Sub New(ByVal backEnd As SuitePrograms.BackEnd)
            m_BackEnd = backEnd
        End Sub

        Friend Shared Function Apt(ByVal id As String) As clsAPT
            Return NavigationDataManagerHelper().FindApt(id)
        End Function

        Private Shared Function NavigationDataManagerHelper() As SelnoTix.NavigationDataManager.NavigationDataHelper
            Return SelnoTix.NavigationDataManager.NavigationDataHelper.Instance(MapNav2.DataSet())
        End Function

        Private Function Validate(ByVal fpl As String, Optional ByVal account As String = "PPS-DEMO") As clsFlightPlanValidationReply
            WebServiceFactoryFacade.RegisterFlightPlanValidationService(m_BackEnd.Url("FlightPlanValidationService"))
            Using service = WebServiceFactoryFacade.GetFlightPlanValidationService()
                Return service.ValidateViaFPLString(account, fpl)
            End Using
        End Function

        ' The message GetATCFPL makes for an A320 from EDDF to EDDM at FL350.
        Private Const Fpl As String = "(FPL-TST01-IS" & vbCrLf & "-A320/M-SDFGHIRWY/S" & vbCrLf & "-EDDF0930" & vbCrLf & "-N0460F350 ANEKI UL975 TABUM" & vbCrLf &
                                      "-EDDM0115" & vbCrLf & "-DOF/240301" & vbCrLf & ")"

        ' The validation service finds the message valid; a route that ends on an airway, or an unknown account, is not.
        <Fact>
        Public Sub ServiceValidatesTheMessage()
            Dim reply = Validate(Fpl)
            Assert.True(reply.IsValid)
            reply = Validate(Fpl.Replace("ANEKI UL975 TABUM", "ANEKI UL975"))
            Assert.False(reply.IsValid)
            Assert.Equal("ROUTE49", reply.IfpsErrors.Single().Code)
            reply = Validate(Fpl, "NO-SUCH-ACCOUNT")
            Assert.Equal("ACCOUNT", reply.InputValidationErrors.Single().Code)
        End Sub

        ' An ATC route read back into legacy route legs: the airway leg between its two points.
        <Fact>
        Public Sub AtcRouteBecomesRouteLegs()
            Dim validator As New LegacyRouteValidator(MapNav2.DataSet())
            Dim legs = validator.GetRouteFromATCRoute(Apt("EDDF"), Apt("EDDM"), "ANEKI UL975 TABUM", 350, 350)
            Dim rows = legs.Tables(0).Rows.Cast(Of DataRow)().Select(Function(r) r.Item(1).ToString()).ToList()
            Assert.Contains("ANEKI", rows)
            Assert.Contains("TABUM", rows)
        End Sub

        ' An elapsed time as the hhmm of item 16.
        <Fact>
        Public Sub ElapsedTimeAsHoursAndMinutes()
            Assert.Equal("0115", RouteTester.RouteTester.GetEET(New EDTOTime With {.Value = 75, .Unit = TimeUnit.Minute}))
            Assert.Equal("0045", RouteTester.RouteTester.GetEET(New EDTOTime With {.Value = 45, .Unit = TimeUnit.Minute}))
        End Sub

    End Class

    ' The route tester on the installation of the collection.
    <Collection(FastroutingSharedData.InstalledSuite.Name)>
    Public Class RouteTesterInstalledTests
        Implements IClassFixture(Of SuitePrograms.BackEnd)

        Private ReadOnly m_BackEnd As SuitePrograms.BackEnd

        Public Sub New(ByVal backEnd As SuitePrograms.BackEnd)
            m_BackEnd = backEnd
        End Sub

        ' A user of an account in the folder (the flight-plan validation service knows PPS-DEMO), with an
        ' A320 aircraft file: 1000-byte blocks, the type of flight, type, WTC, equipment and SSR in block 2,
        ' the level table in block 10, the speeds in block 12.
        Private Shared Function UserWithAircraft(ByVal folder As String, Optional ByVal accountName As String = "London Air") As SelnoTix.Legacy.LegacyPPSUser
            Dim account As New SelnoTix.Legacy.LegacyPPSAccount(1, "LON", True, accountName, New SelnoTix.Utility.ASIoUtility.ASDirectory(folder))
            Dim blocks(12 * 1000 - 1) As Byte
            Text.Encoding.ASCII.GetBytes("A320").CopyTo(blocks, 99)
            Text.Encoding.ASCII.GetBytes("SA320MSDFGHIRWY   S").CopyTo(blocks, 1000 + 8)
            BitConverter.GetBytes(CShort(350)).CopyTo(blocks, 9 * 1000 + 99)
            BitConverter.GetBytes(CShort(460)).CopyTo(blocks, 11 * 1000 + 99)
            File.WriteAllBytes(Path.Combine(Directory.CreateDirectory(SelnoTix.Legacy.PPS2CBSettings.AssetsDir(account)).FullName, "A320.ac6"), blocks)
            Return New SelnoTix.Legacy.LegacyPPSUser(1, "LONanna", "pw", account, True)
        End Function

        ' The message from the flight's data: the destination is a user airport of the installed
        ' user-airport list, the departure is NAV2's; an airport found in neither gives no message.
        <Fact>
        Public Sub AtcFlightPlanNamesTheUserAirport()
            Dim folder = Path.Combine(Path.GetTempPath(), "p139", Guid.NewGuid().ToString("N"))
            Dim user = UserWithAircraft(folder)
            Dim aircraft As New PPSData.clsAcftData()
            aircraft.Load(user, "A320")
            Try
                Using New InstalledUserAirports(user, "XUSR;Home Field;N49.25;E9.5;2;600;2500;;")
                    Dim fpl = RouteTester.RouteTester.Instance(MapNav2.DataSet()).GetATCFPL(user, aircraft, "EDDF", "XUSR", 350, "ANEKI UL975 TABUM",
                                                                                            New Date(2024, 3, 1, 9, 30, 0), TimeSpan.FromMinutes(75), "TST01", EDTOATCFlightRules.I)
                    Assert.Contains("-EDDF0930" & vbCrLf, fpl)
                    Assert.Contains("-N0460F350 ANEKI UL975 TABUM" & vbCrLf & "-XUSR0115", fpl)
                    Assert.Null(RouteTester.RouteTester.Instance(MapNav2.DataSet()).GetATCFPL(user, aircraft, "EDDF", "XNON", 350, "ANEKI UL975 TABUM",
                                                                                              New Date(2024, 3, 1, 9, 30, 0), TimeSpan.FromMinutes(75), "TST01", EDTOATCFlightRules.I))

                    ' From a flight log: the SSR letters without Mode S data, and a Mach speed in hundredths.
                    Dim log As New EDTOFlightLog With {
                        .FlightSpecification = New EDTOFlightSpecification With {
                            .ATCCallsign = "TST01", .DepartureTime = New Date(2024, 3, 1, 9, 30, 0), .Flightlevel = 350,
                            .DepartureAirport = New EDTOAirport With {.Identifier = "EDDF"}, .DestinationAirport = New EDTOAirport With {.Identifier = "XUSR"},
                            .FlightRoute = New EDTORoute With {.ATCRoute = "ANEKI UL975 TABUM"},
                            .ATCData = New EDTOFlightATCData With {.ATCOtherItemFieldList = New EDTOATCOtherItemFieldList()},
                            .Aircraft = New EDTOAircraft With {
                                .TrueAirSpeed = New EDTOSpeed With {.Value = 0.78, .Unit = SpeedUnit.MachNumber},
                                .AircraftTypeSpecification = New EDTOAircraftTypeSpecification With {.AircraftType = New EDTOAircraftType With {.AircraftICAOId = "A320"}},
                                .AircraftATCInfo = New EDTOAircraftATCInfo With {.AircraftEquipment = New EDTOAircraftEquipment With {
                                    .RadioAndNavEquipment = New EDTORadioAndNavigationEquipment With {.StandardEquipment = True, .ACARSEquipment = New EDTOACARSEquipment(),
                                                                                                     .CPDLCEquipment = New EDTOCPDLCEquipment(), .RTFEquipment = New EDTORTFEquipment()},
                                    .SurveillanceEquipment = New EDTOSSREquipment With {.ModeAC = True, .ADSCapabilities = New EDTOADSCapabilities()}}}}},
                        .FlightTimes = New EDTOFlightTimes With {.ActualTime = New EDTOTime With {.Value = 75, .Unit = TimeUnit.Minute}}}
                    Assert.Contains("-S/C" & vbCrLf & "-EDDF0930" & vbCrLf & "-M078F350 ANEKI UL975 TABUM" & vbCrLf & "-XUSR0115",
                                    RouteTester.RouteTester.Instance(MapNav2.DataSet()).GetATCFPL(user, log))
                End Using
            Finally
                Directory.Delete(folder, True)
            End Try
        End Sub

        ' The test window's thread as the program's message loop runs it: what is posted to it (the
        ' Test button's worker completion) runs between its messages. (Mono's own Windows Forms
        ' context posts to the thread that first made one in the process.)
        Private Class WindowThread
            Inherits Threading.SynchronizationContext
            Public ReadOnly Posted As New Concurrent.ConcurrentQueue(Of Action)

            Public Overrides Sub Post(ByVal d As Threading.SendOrPostCallback, ByVal state As Object)
                Posted.Enqueue(Sub() d(state))
            End Sub
        End Class

        ' TestRoute builds the flight's message (an A320 from EDDF to EDDM at FL350 on the route) and opens
        ' the test window with it, without waiting (so it returns an empty text); the window's Test button
        ' has the service validate it. The window runs on a thread of its own, which pumps its messages and
        ' closes it. Gives the message, the response and the codes of the errors grid's rows.
        Private Function TestInWindow(ByVal route As String, Optional ByVal level As Integer = 350) As String()
            ValneMexTests.Display.Ensure()
            WebServiceFactoryFacade.RegisterFlightPlanValidationService(m_BackEnd.Url("FlightPlanValidationService"))
            SelnoTix.Legacy.Connectivity.Network.IsConnected = True
            Dim folder = Path.Combine(Path.GetTempPath(), "p139", Guid.NewGuid().ToString("N"))
            Dim user = UserWithAircraft(folder, "PPS-DEMO")
            Dim shown As String() = Nothing
            Dim failure As Exception = Nothing
            Dim thread As New Threading.Thread(
                Sub()
                    Try
                        Using New InstalledUserAirports(user)
                            Assert.Equal("", RouteTester.RouteTester.Instance(MapNav2.DataSet()).TestRoute(user, "A320", level, RouteTesterTests.Apt("EDDF"), RouteTesterTests.Apt("EDDM"),
                                route, New Date(2024, 3, 1, 9, 30, 0), TimeSpan.FromMinutes(75), EDTOATCFlightRules.I))
                        End Using
                        Using window = Application.OpenForms.OfType(Of WebTestRoute)().Single()
                            Dim messages As New WindowThread()
                            Threading.SynchronizationContext.SetSynchronizationContext(messages)
                            CType(window.Controls.Find("btnTest", True).Single(), Button).PerformClick()
                            Dim response = window.Controls.Find("txtResponse", True).Single()
                            Dim deadline = Date.UtcNow.AddSeconds(30)
                            Dim posted As Action = Nothing
                            While response.Text = "" AndAlso Date.UtcNow < deadline
                                While messages.Posted.TryDequeue(posted)
                                    posted()
                                End While
                                Application.DoEvents()
                                Threading.Thread.Sleep(20)
                            End While
                            Dim grid = CType(window.Controls.Find("GridEX1", True).Single(), Janus.Windows.GridEX.GridEX)
                            shown = {window.Controls.Find("txtFPLText", True).Single().Text, response.Text, String.Join(",", grid.GetRows().Select(Function(r) r.Cells("Code").Value))}
                            window.Close()
                        End Using
                    Catch ex As Exception
                        failure = ex
                    End Try
                End Sub) With {.IsBackground = True}
            thread.SetApartmentState(Threading.ApartmentState.STA)
            thread.Start()
            Try
                Assert.True(thread.Join(120000), "the test window did not close within two minutes")
                If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
            Finally
                Directory.Delete(folder, True)
            End Try
            Return shown
        End Function

        ' The window tests the flight's message, which the service finds valid; level 0 takes the aircraft's FL350.
        <Fact>
        Public Sub TestRouteOpensTheWindowOnTheMessage()
            Dim shown = TestInWindow("ANEKI UL975 TABUM", 0)

            Assert.Contains("(FPL-A320-IS" & vbCrLf & "-A320/M-SDFGHIRWY/S", shown(0))
            Assert.Contains("-N0460F350 ANEKI UL975 TABUM" & vbCrLf & "-EDDM0115", shown(0))
            Assert.Equal("FPL validation succeeded", shown(1))
        End Sub

        ' A route that ends on an airway fails; the window's errors grid lists the service's error.
        <Fact>
        Public Sub TestWindowListsTheErrors()
            Dim shown = TestInWindow("ANEKI UL975")

            Assert.StartsWith("FPL validation failed", shown(1))
            Assert.Equal("ROUTE49", shown(2))
        End Sub
    End Class
End Namespace
