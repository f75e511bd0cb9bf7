Namespace Global.ErrorHandler

    ''' <summary>
    ''' The control panel's error reporting: an error that a page catches is written to the log with the text the
    ''' page shows for it.
    ''' </summary>
    Public Module ErrorHandler

        Private ReadOnly s_Log As SelnoTix.Utility.ASErrorHandling.ASLog = SelnoTix.Utility.ASErrorHandling.ASLogManager.Instance.GetLogger(GetType(ErrorHandler))

        Public Sub CatchError(ByVal Text As String, ByVal ex As Exception)
            s_Log.Warning(Text, ex)
        End Sub
    End Module
End Namespace
