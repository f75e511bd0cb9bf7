Imports FastRouting
Imports SelnoTix.Domain.Users
Imports SelnoTix.Domain.Configurations.Entity.Users
Imports System.Windows.Forms
Imports SelnoTix.Foundation.ASWebServices
Imports SelnoTix.VB.Tests.SuitePrograms

Namespace FastRoutingTests
    ' The airport's weather and NOTAMs from the stand-in back-end's WX data and EROPS alternates services.
    ' It runs in the collection of 073's online tests, which register the same services to a back-end of
    ' their own that is stopped after them.
    <Collection(FastroutingSharedData.InstalledSuite.Name)>
    Public Class ServicesTests
        Implements IClassFixture(Of BackEnd)

        Private ReadOnly StandIn As BackEnd

        Public Sub New(ByVal backEnd As BackEnd)
            StandIn = backEnd
        End Sub

        ' METAR and TAF, and the NOTAMs of the airport, for the user's account.
        <Fact>
        Public Sub AirportDialogShowsWeatherAndNotams()
            ValneMexTests.Display.Ensure()
            WebServiceFactoryFacade.RegisterWXDataService(StandIn.Url("WXDataService"))
            WebServiceFactoryFacade.RegisterEROPSAltsSpecifierService(StandIn.Url("EROPSAltsSpecifierService"))
            ' A failed fetch is only traced (093's ErrorHandler); the trace is shown if the NOTAMs are missing.
            Dim traced As New IO.StringWriter()
            Dim listener As New TextWriterTraceListener(traced)
            Trace.Listeners.Add(listener)
            Dim wx As String = Nothing, notams As String = Nothing, title As String = Nothing
            Try
                ' Opened once more where the NOTAMs are missing (a call on the UI thread under Mono, see ProgramRun.Twice).
                Dim listed = ProgramRun.Twice(Sub()
                                                  Using frm As New frmAPTWXNotam With {.APTId = "EDDF", .User = New EUser(1, New EUserName("pilot1"), "secret1", Nothing)}
                                                      frm.Show()
                                                      wx = FormsTests.Find(Of TextBoxBase)(frm, "txtWX").Text
                                                      notams = FormsTests.Find(Of TextBoxBase)(frm, "txtNOTAM").Text
                                                      title = frm.Text
                                                  End Using
                                              End Sub, Function() notams.Contains("A1234/26 RWY 07C/25C CLSD"))
                Assert.StartsWith("EDDF 150050Z 24012KT", wx)
                Assert.Contains("TAF", wx)
                Assert.True(listed, "NOTAMs: """ & notams & """, traced: " & traced.ToString())
                Assert.EndsWith(" EDDF", title)
            Finally
                Trace.Listeners.Remove(listener)
            End Try
        End Sub
    End Class
End Namespace
