' Holds one application object for the whole process: startup code stores it with
' SetApplicationInstance and callers read it through the shared properties. GenericInstance goes
' through ApplicationInstance, so both throw until the setter has run.
Imports SelnoTix.Domain.ASInterfaces.ApplicationInterface
Imports SelnoTix.Domain.ASInterfaces.ManagerInterfaces.ManagerRepository


Public Class EApplicationAccessor
    Protected Sub New()
    End Sub

#Region "Shared properties"

    Public Shared ReadOnly Property ApplicationInstance() As IASApplication
        Get
            If s_ApplicationInstance Is Nothing Then Throw New Exception("Application instance is not set. Invoke 'StartApplication' at startup.")
            Return s_ApplicationInstance
        End Get
    End Property
    Public Shared ReadOnly Property GenericInstance() As IGenericManagersRepository
        Get
            Return ApplicationInstance.GenericManagerRepository
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Passing Nothing puts the accessor back into its unset, throwing state; a later call replaces
    ''' the held instance.
    ''' </summary>
    Public Shared Sub SetApplicationInstance(ByVal appInstance As IASApplication)
        s_ApplicationInstance = appInstance
    End Sub

#Region "Shared members "
    Private Shared s_ApplicationInstance As IASApplication = Nothing
#End Region

End Class
