''' <summary>
''' Holds the outcome of one AMEXSY upload: Result starts as Undetermined until set, and
''' UploadHandlerResults starts as an empty list rather than Nothing.
''' </summary>
Public Class AMEXSYUploadFlightResult
    Public Property Result() As CBUploadResult = CBUploadResult.Undetermined
    Public Property ResultMessage() As String
    Public Property ResultHeader() As String
    Public Property UploadHandlerResults() As List(Of ICBUploadHandlerResult) = New List(Of ICBUploadHandlerResult)
    Public Property FPLId() As Integer
    Public Property ErrorDescription As String
End Class
