' Produces PPSPrSet.ini holding only the base constructor's standard entries.
Imports ASInterfaces.UserInterfaces

Public Class PPSPrSetIniFile
    Inherits PPSIniFileBase

    Public Sub New(ByVal user As IUser)
        MyBase.New(user, PPSCommands.PPSPrSet)
    End Sub

End Class
