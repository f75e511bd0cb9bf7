' Builds PPSAcft.ini content: the base class's standard entries plus the PPS program files folder.
Imports ASInterfaces.UserInterfaces

Public Class PPSAcftIniFile
    Inherits PPSIniFileBase

    Public Sub New(ByVal user As IUser)
        MyBase.New(user, PPSCommands.PPSAcft)
        AddFileContent(FileContentType.PPSProgramFiles)
    End Sub
End Class
