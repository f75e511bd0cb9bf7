''' <summary>
''' Specialisation of CBFlightUploadException whose constructors pass message and inner exception
''' straight to the base, adding no state.
''' </summary>
Public Class CBFlightUploadTrayLogException
    Inherits CBFlightUploadException

    Sub New()

        MyBase.New()

    End Sub

    Sub New(ByVal message As String)

        MyBase.New(message)

    End Sub

    Sub New(ByVal message As String, ByVal ex As Exception)

        MyBase.New(message, ex)

    End Sub

End Class
