Namespace My

    Partial Friend Class MyApplication

        ' Before the start form loads: the settings of the legacy layer (accounts, users, folders) are
        ' read through the application, and the services the forms call are registered.
        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As ApplicationServices.StartupEventArgs) Handles Me.Startup
            ASConfiguration.EApplication.StartApplication(SelnoTix.Domain.ManagerFactory.MManagerFactory.Instance)
            SelnoTix.Legacy.EApplicationAccessor.SetApplicationInstance(ASConfiguration.EApplication.Instance)
            SelnoTix.Foundation.ASWebServices.WebServiceFactoryFacade.RegisterEROPSAltsSpecifierService()
            SelnoTix.Foundation.ASWebServices.WebServiceFactoryFacade.RegisterWXDataService()
            SelnoTix.Foundation.ASWebServices.WebServiceFactoryFacade.RegisterCrewBriefingUserService()
        End Sub
    End Class
End Namespace
