Imports SelnoTix.Utility.ASErrorHandling

''' <summary>The error of the FLT file foundation (missing path, file not found).</summary>
Public Class ASFLTFileFoundationException
    Inherits ASException

    Public Sub New(ByVal message As String, ByVal innerException As Exception, ByVal severityLevel As SeverityLevel)
        MyBase.New(severityLevel, message, innerException, Nothing)
    End Sub
End Class
