Imports RouteTester
Imports SelnoTix.Domain.ServiceInterfaces.Entity
Imports SelnoTix.Foundation.ASWebServices
Imports SelnoTix.Foundation.ASWebServices.FlightPlanValidationAndRouteAssistanceServiceReference
Imports SelnoTix.Legacy.Navigation
Imports SelnoTix.Legacy.NavItems
Imports SelnoTix.VB.Tests.MapTests

Namespace RouteTesterTests
    ' The route tester on the NAV2 data set of MapNav2; the flight-plan validation service of the
    ' stand-in back-end checks the messages.
    Public Class RouteTesterTests
        Implements IClassFixture(Of SuitePrograms.BackEnd)

        Private ReadOnly m_BackEnd As SuitePrograms.BackEnd

        Public Sub New(ByVal backEnd As SuitePrograms.BackEnd)
            m_BackEnd = backEnd
        End Sub

        Private Shared Function Apt(ByVal id As String) As clsAPT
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

        ' The message GetATCFPL makes for an A320 from EDDF to EDDM at FL350 (J2 is not run here: it reads the
        ' installed CSV configuration under the machine's common application data, which a test may not write).
        Private Const Fpl As String = "(FPL-TST01-IS" & vbCrLf & "-A320/M-SDFGHIRWY/S" & vbCrLf & "-EDDF0930" & vbCrLf & "-N0460F350 ANEKI UL975 TABUM" & vbCrLf &
                                      "-EDDM0115" & vbCrLf & "-DOF/240301" & vbCrLf & ")"

        ' J1: the validation service finds the message valid; a route that ends on an airway, or an unknown account, is not.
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

        ' J3: the test window (built, not shown) lists the service's errors in its response text.
        <Fact>
        Public Sub TestWindowShowsTheErrors()
            ValneMexTests.Display.Ensure()
            Dim reply = Validate(Fpl.Replace("A320/M", "A320/Q"))
            Using window As New WebTestRoute()
                window.HandleNMFailedResponse(reply.IfpsErrors.ToList(), reply.InputValidationErrors.ToList())
                Assert.Contains("FPL validation failed", WebTestRoute.Response)
                Assert.Contains("SYN109: Item 9", WebTestRoute.Response)
                Assert.False(WebTestRoute.FPLValidationSucceeded)
            End Using
        End Sub

        ' J4: an ATC route read back into legacy route legs: the airway leg between its two points.
        <Fact>
        Public Sub AtcRouteBecomesRouteLegs()
            Dim validator As New LegacyRouteValidator(MapNav2.DataSet())
            Dim legs = validator.GetRouteFromATCRoute(Apt("EDDF"), Apt("EDDM"), "ANEKI UL975 TABUM", 350, 350)
            Dim rows = legs.Tables(0).Rows.Cast(Of DataRow)().Select(Function(r) r.Item(1).ToString()).ToList()
            Assert.Contains("ANEKI", rows)
            Assert.Contains("TABUM", rows)
        End Sub

        ' J5: an elapsed time as the hhmm of item 16.
        <Fact>
        Public Sub ElapsedTimeAsHoursAndMinutes()
            Assert.Equal("0115", RouteTester.RouteTester.GetEET(New EDTOTime With {.Value = 75, .Unit = TimeUnit.Minute}))
            Assert.Equal("0045", RouteTester.RouteTester.GetEET(New EDTOTime With {.Value = 45, .Unit = TimeUnit.Minute}))
        End Sub
    End Class
End Namespace
