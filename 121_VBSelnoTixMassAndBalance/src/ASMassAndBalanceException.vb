' Wraps mass-and-balance errors in an application exception that defaults to error severity, with
' overloads that pass a message, an inner exception, an explicit severity or a sender through to
' the base type.
Imports SelnoTix.Utility.ASErrorHandling

Friend Class ASMassAndBalanceException
    Inherits ASApplicationException

    Public Sub New()
    End Sub

    Public Sub New(str As String)
        MyBase.New(SeverityLevel.Error, str)
    End Sub

    Public Sub New(str As String, ex As Exception)
        MyBase.New(SeverityLevel.Error, str, ex)
    End Sub

    Public Sub New(ex As Exception)
        MyBase.New(SeverityLevel.Error, Nothing, ex)
    End Sub

    Public Sub New(str As String, ex As Exception, severity As SeverityLevel)
        MyBase.New(severity, str, ex)
    End Sub

    Public Sub New(level As SeverityLevel, message As String, innerException As Exception, sender As Object)
        MyBase.New(level, message, innerException, sender)
    End Sub
End Class
