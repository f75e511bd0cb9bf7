' Builds PPSPriceWin.ini: standard entries plus routing exe, account name and program files
' folder.
Imports ASInterfaces.UserInterfaces

Public Class PPSPriceCalcIniFile
    Inherits PPSIniFileBase

    Public Sub New(ByVal user As IUser)
        MyBase.New(user, PPSCommands.PPSPriceWin)
        AddFileContent(FileContentType.FastRoutingExeFilePath)
        ' Each instance gets a new GUID and the current UTC time as yyyyMMddHHmm.
        AddFileContent(FileContentType.UniqueId)
        AddFileContent(FileContentType.FullAccountName)
        AddFileContent(FileContentType.DepartureTime)
        AddFileContent(FileContentType.PPSProgramFiles)

    End Sub

End Class
