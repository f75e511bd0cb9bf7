' Produces PPSMisc.ini holding only the base constructor's standard entries.
Imports ASInterfaces.UserInterfaces

Public Class PPSMiscIniFile
    Inherits PPSIniFileBase

    Public Sub New(ByVal user As IUser)
        MyBase.New(user, PPSCommands.PPSMisc)
    End Sub
End Class
