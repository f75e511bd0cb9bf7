''' <summary>
''' Exception that can carry an error code string alongside the message and inner exception. The
''' code defaults to an empty string and is set only by the four-argument constructor or through the
''' ErrorCode property.
''' </summary>
Public Class CBAddFlightException
   Inherits Exception

   Sub New()
      MyBase.New()
   End Sub

   Sub New(ByVal message As String)
      MyBase.New(message)
   End Sub

   Sub New(ByVal message As String, ByVal ex As Exception)
      MyBase.New(message, ex)
   End Sub

   Sub New(ByVal message As String, ByVal errorCode As String, ByVal ex As Exception)
      MyBase.New(message, ex)
      _errorCode = errorCode
   End Sub

   Private _errorCode As String = ""

   Public Property ErrorCode() As String
      Get
         Return _errorCode
      End Get
      Set(ByVal value As String)
         _errorCode = value
      End Set
   End Property

End Class
