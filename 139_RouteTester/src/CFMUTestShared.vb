''' <summary>
''' Wraps a flight plan validation response text, labels it ACK, REJ or UNKNOWN by its title marker,
''' and splits it into error records. Both public error methods of TestResult go through one private
''' scanner, which cuts the text at each "-ERROR" marker. CFMUTestError holds each cut piece as a
''' description, or copies code and description from a service error object and records which kind
''' it came from.
''' </summary>
Public Class CFMUTestShared

    Public Class TestResult
        Public Property Text As String
        Public Property Type As String

        Public Sub New()
        End Sub

        Public Sub New(ResultString As String)
            MyClass.New()
            Me.Text = ResultString
            ' ACK is checked first, so a text holding both title markers is labelled ACK.
            If Text.IndexOf("-TITLE ACK") >= 0 Then
                Type = "ACK"
            ElseIf Text.IndexOf("-TITLE REJ") >= 0 Then
                Type = "REJ"
            Else
                Type = "UNKNOWN"
            End If
        End Sub

        Public Function GetErrorsFromResponse() As List(Of CFMUTestError)
            Try
                Return GetErrorsFromResponse(Me.Text)
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
        End Function

        Public Function GetErrorStringFromResponse() As String
            Dim sb As New System.Text.StringBuilder
            Try
                For Each [Error] As CFMUTestError In GetErrorsFromResponse(Me.Text)
                    Call sb.AppendLine([Error].Description)
                Next
                Return sb.ToString
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
        End Function

        Private Function GetErrorsFromResponse(Response As String) As List(Of CFMUTestError)
            Dim Errors As New List(Of CFMUTestError)
            Try
                ' Searching an uppercased copy makes the marker match in any case, while the
                ' pieces are still cut from the original text.
                Dim index As Integer = Response.ToUpper.IndexOf("-ERROR")
                Do While index >= 0
                    ' Each error ends at the next hyphen, so a hyphen inside an error's own
                    ' wording cuts it short. For "-ERROR ROUTE X -ERROR Y" the first marker is at
                    ' 0 and the next hyphen at 15, giving "-ERROR ROUTE X ".
                    Dim index2 As Integer = Response.ToUpper.IndexOf("-", index + 1)
                    If index2 > index Then
                        ' Removing CRLF pairs turns a wrapped error into a single line.
                        Dim error1 As New CFMUTestError(Response.Substring(index, index2 - index).Replace(vbCrLf, ""))
                        Call Errors.Add(error1)
                        ' The next search starts one past the current marker, not at the hyphen,
                        ' so the following "-ERROR" is still found.
                        index = Response.ToUpper.IndexOf("-ERROR", index + 1)
                    Else
                        ' With no later hyphen the error runs to the end of the text and the scan
                        ' stops.
                        Call Errors.Add(New CFMUTestError(Response.Substring(index).Replace(vbCrLf, "")))
                        index = -1
                    End If
                Loop
                Return Errors
            Catch ex As Exception
                Throw New Exception(ex.ToString)
            End Try
        End Function
    End Class

    Public Class CFMUTestError
        Inherits SelnoTix.Foundation.ASWebServices.FlightPlanValidationAndRouteAssistanceServiceReference.IFPSError

        ''' <summary>
        ''' Text-built errors keep this empty; only the constructors that take service error objects
        ''' set it.
        ''' </summary>
        Public Property Type As String = ""

        Public Sub New()
        End Sub

        Public Sub New(Text As String)
            MyClass.New()
            MyBase.Description = Text
        End Sub

        Public Sub New(IFPSError As SelnoTix.Foundation.ASWebServices.FlightPlanValidationAndRouteAssistanceServiceReference.IFPSError)
            MyClass.New()
            MyBase.Code = IFPSError.Code
            MyBase.Description = IFPSError.Description
            Me.Type = "IFPSError"
        End Sub

        Public Sub New(InputError As SelnoTix.Foundation.ASWebServices.FlightPlanValidationAndRouteAssistanceServiceReference.InputValidationError)
            MyClass.New()
            MyBase.Code = InputError.Code
            MyBase.Description = InputError.Description
            Me.Type = "InputValidationError"
        End Sub

    End Class

End Class
