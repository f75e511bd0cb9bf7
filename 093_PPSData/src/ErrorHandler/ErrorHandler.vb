Namespace Global.ErrorHandler
    ''' <summary>
    ''' The legacy parts' error sink: an error caught in a handler is written to the trace listeners
    ''' (and so to the debug log) with its message and stack, and the work goes on. A module, so that
    ''' callers reach CatchError as ErrorHandler.CatchError or alone after Imports ErrorHandler.
    ''' </summary>
    Public Module ErrorHandler
        Public Sub CatchError(ByVal ex As Exception)
            CatchError("", ex)
        End Sub

        Public Sub CatchError(ByVal ErrorText As String)
            Trace.TraceError("{0}", ErrorText)
        End Sub

        Public Sub CatchError(ByVal Message As String, ByVal ex As Exception)
            Trace.TraceError("{0}{1}", If(Message = "", "", Message & ": "), ex)
        End Sub
    End Module
End Namespace
