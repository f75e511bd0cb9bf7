' Extends MManagerFactory so that aircraft managers are created through
' MAircraftManager.CreateManagerInstance for the repository passed in.
Imports SelnoTix.Domain.ManagerFactory
Imports ASInterfaces.ManagerInterfaces

Imports SelnoTix.Domain.ASInterfaces.ManagerInterfaces.ManagerRepository
Imports SelnoTix.Domain.Aircraft


Public Class PPS32TrayManagerFactory
    Inherits MManagerFactory

    Public Function CreateAircraftManager(ByVal owner As IManagersRepository) As IMAircraftManager
        ' The owner is passed on unchecked, so CreateManagerInstance alone decides what happens
        ' when it is null.
        Return MAircraftManager.CreateManagerInstance(owner)
    End Function

End Class
