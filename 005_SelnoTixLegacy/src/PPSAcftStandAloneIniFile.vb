' Builds ACFT.CFG content for stand-alone aircraft runs; the base constructor adds no standard
' entries for this command.
Imports ASInterfaces.UserInterfaces

Public Class PPSAcftStandAloneIniFile
    Inherits PPSIniFileBase

    Public Sub New(ByVal user As IUser, ByVal acft As String)
        MyBase.New(user, PPSCommands.PPSAcftStandAlone)

        ' A null or empty acft is written as "???".
        AddFileContent(FileContentType.AcftName, acft)
        AddFileContent(FileContentType.AcftDirectoryPath)
        AddFileContent(FileContentType.TempDirectoryPath)
        AddFileContent(FileContentType.PdfProgram)
        FileName = "ACFT.CFG"

    End Sub
End Class
