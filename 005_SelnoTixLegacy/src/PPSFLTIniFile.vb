' Builds PPSFLT.ini: standard entries plus a new shared-mutex name and the weather and met
' folders; NavDataDir, already set by the base, is only overwritten.
Imports ASInterfaces.UserInterfaces

Public Class PPSFLTIniFile
    Inherits PPSIniFileBase

    Public Sub New(ByVal user As IUser)
        MyBase.New(user, PPSCommands.PPSFLT)
        AddFileContent(FileContentType.PPSSharedMutex)
        AddFileContent(FileContentType.NavDataDir)
        AddFileContent(FileContentType.WxDataDir)
        AddFileContent(FileContentType.MetDataDir)
    End Sub

End Class
