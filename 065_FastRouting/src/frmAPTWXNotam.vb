''' <summary>
''' Fills two text boxes with weather and NOTAM text for one airport, each fetched on load from its
''' own web service, created and disposed in turn.
''' </summary>
Public Class frmAPTWXNotam

    Public User As ASInterfaces.UserInterfaces.IUser
    ''' <summary>
    ''' Set before showing the form; it is appended to the title and sent to both services.
    ''' </summary>
    Public APTId As String = ""

    Private Sub APTWXNotam_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Text = Me.Text & " " & APTId


            Using WXService As SelnoTix.Foundation.ASWebServices.Interfaces.IWXDataService = SelnoTix.Foundation.ASWebServices.WebServiceFactoryFacade.GetWXDataService()
                txtWX.Text = WXService.GetWXForAptICAO(User, APTId)
            End Using

            Using EROPSAltsSpecifierService As SelnoTix.Foundation.ASWebServices.Interfaces.IEROPSAltsSpecifierService = SelnoTix.Foundation.ASWebServices.WebServiceFactoryFacade.GetEROPSAltsSpecifierService()
                txtNOTAM.Text = EROPSAltsSpecifierService.LoadNOTAMsForAptICAO(APTId, User)
            End Using
        Catch ex As Exception
            ' A failure in the weather call skips the NOTAM fetch.
            ErrorHandler.ErrorHandler.CatchError(ex)
        End Try
    End Sub
End Class
