''' <summary>
''' Defines the application's exception types and a small helper that shows errors to the user.
''' CatchError's Exception overload turns the exception into its ToString text and hands it to the
''' string overload, which shows it in a message box. The four limit exceptions each offer a
''' parameterless constructor with a fixed default message, plus the usual message and
''' inner-exception forms. ValidationException carries its text in a separate ValidationError
''' property instead of the exception message.
''' </summary>
Public Class PPSException
    Inherits Exception

    ''' <summary>
    ''' Starts as False until a caller sets it.
    ''' </summary>
    Public Critical As Boolean = False
End Class


''' <summary>
''' Error handler handles all Exceptions that occur
''' </summary>
''' <remarks></remarks>
Public Class Errorhandler

    ''' <summary>
    ''' Catch and show the error
    ''' </summary>
    ''' <param name="ex"></param>
    ''' <remarks></remarks>
    Public Shared Sub CatchError(ByVal ex As Exception)
        ' ToString includes the type name, message and stack trace, so the box shows more than
        ' Message alone.
        CatchError(ex.ToString)

    End Sub


    ''' <summary>
    ''' Catch and show the error
    ''' </summary>
    ''' <param name="ExceptionString"></param>
    ''' <remarks></remarks>
    Public Shared Sub CatchError(ByVal ExceptionString As String)

        ' MsgBox is modal, so the caller waits here until the user closes the box.
        MsgBox(ExceptionString)

    End Sub

End Class


Public Class TotalPaxExceededException
    Inherits Exception
    Public Sub New()
        ' The default text names the passenger limit; callers wanting specific numbers pass their
        ' own message through the other constructors.
        MyBase.New("Total number of passengers is exceeding the Max Pax limit for this aircraft configuration")

    End Sub

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(ByVal message As String, ByVal innerException As Exception)
        MyBase.New(message, innerException)
    End Sub
End Class


Public Class TotalLuggageExceededException
    Inherits Exception
    Public Sub New()
        MyBase.New("Total weight of luggage is exceeding the Max Luggage limit for this aircraft configuration")

    End Sub

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(ByVal message As String, ByVal innerException As Exception)
        MyBase.New(message, innerException)
    End Sub
End Class


Public Class TotalFuelWeightExceededException
    Inherits Exception
    Public Sub New()
        MyBase.New("Total weight of Fuel is exceeding the Max Fuel limit for this aircraft configuration")

    End Sub

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(ByVal message As String, ByVal innerException As Exception)
        MyBase.New(message, innerException)
    End Sub
End Class


Public Class TotalFuelWeightLessThanMinReqException
    Inherits Exception
    Public Sub New()
        MyBase.New("Total weight of Fuel is less than the Min Req Fuel for this aircraft on this flight")

    End Sub

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(ByVal message As String, ByVal innerException As Exception)
        MyBase.New(message, innerException)
    End Sub
End Class


Public Class ValidationException
    Inherits Exception

#Region "Properties"

    Private pValidationError As String
    Public Property ValidationError() As String
        Get
            Return pValidationError
        End Get
        Set(ByVal Value As String)
            pValidationError = Value
        End Set
    End Property

#End Region

#Region "Meethods"

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Message stays the base default text, because the base constructor is called without a
    ''' message; read ValidationError for the detail.
    ''' </summary>
    Public Sub New(ByVal ValidationError As String)
        Me.New()
        Me.ValidationError = ValidationError
    End Sub

#End Region

End Class


Public Class SyncFailedException
    Inherits Exception
    Public Sub New()
        ' With only this constructor, Message is always the framework's generic text.
        MyBase.New()

    End Sub
End Class
