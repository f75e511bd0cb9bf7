' Wraps group-upload failures in the application exception type, with every overload using error
' severity unless the caller passes its own, and none passing a final base argument.
Imports SelnoTix.Utility.ASErrorHandling
Friend Class ASGroupUploadException
  Inherits ASApplicationException

  Public Sub New()
    MyBase.New()
  End Sub

  Public Sub New(ByVal str As String)
    MyBase.New(SeverityLevel.ErrorLevel, str, Nothing, Nothing)
  End Sub

  Public Sub New(ByVal str As String, ByVal ex As Exception)
    MyBase.New(SeverityLevel.ErrorLevel, str, ex, Nothing)
  End Sub

  Public Sub New(ByVal ex As Exception)
    MyBase.New(SeverityLevel.ErrorLevel, Nothing, ex, Nothing)
  End Sub

  Public Sub New(ByVal str As String, ByVal ex As Exception, ByVal severity As SeverityLevel)
    MyBase.New(severity, str, ex, Nothing)
  End Sub
End Class
