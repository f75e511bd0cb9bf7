''' <summary>
''' Exception the flight uploader throws for missing or unusable flight data; each constructor
''' passes its arguments straight to Exception.
''' </summary>
Public Class AMEXSYFlightUploadException : Inherits Exception

    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
    Public Sub New(ByVal message As String, ByVal ex As Exception)
        MyBase.New(message, ex)
    End Sub
End Class
