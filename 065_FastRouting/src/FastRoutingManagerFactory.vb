''' <summary>
''' Extends the inherited manager factory with a lazily created shared instance that hides the base
''' Instance property. Its aircraft-manager creator casts the given repository to the user-specific
''' repository interface before delegating to MAircraftManager.
''' </summary>
Public Class FastRoutingManagerFactory
    Inherits SelnoTix.Domain.ManagerFactory.MManagerFactory

#Region "Public methods"
    ''' <summary>
    ''' Because this method shadows rather than overrides, it runs only when called through a
    ''' reference typed as FastRoutingManagerFactory.
    ''' </summary>
    Public Shadows Function CreateAircraftManager(ByVal owner As SelnoTix.Domain.ASInterfaces.ManagerInterfaces.ManagerRepository.IManagersRepository) As ASInterfaces.ManagerInterfaces.IMAircraftManager
        ' CType throws an InvalidCastException when owner does not implement
        ' IUserSpecificManagersRepository.
        Return SelnoTix.Domain.Aircraft.MAircraftManager.CreateManagerInstance(CType(owner, SelnoTix.Domain.ASInterfaces.ManagerInterfaces.ManagerRepository.IUserSpecificManagersRepository))
    End Function
#End Region

#Region "Public properties"
    Public Shared Shadows ReadOnly Property Instance() As SelnoTix.Domain.ManagerFactory.MManagerFactory
        Get
            ' The instance is created on first access and the same object is returned afterwards.
            If s_Instance Is Nothing Then
                s_Instance = New FastRoutingManagerFactory()
            End If
            Return s_Instance
        End Get
    End Property
#End Region

End Class
