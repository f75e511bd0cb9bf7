''' <summary>
''' Shared transport state: the debug log that every part of the program writes to.
''' </summary>
Module basUdp
    ''' <summary>
    ''' The debug log. Each entry is written with its time to the trace listeners; the start adds a
    ''' log file (setting LogFile) when one is set.
    ''' </summary>
    Public NotInheritable Class dbg
        Public Shared Sub Log(ByVal message As String, Optional ByVal detail As String = Nothing)
            Trace.WriteLine(Date.Now.ToString("yyyy-MM-dd HH:mm:ss.fff") & " " & message & If(detail Is Nothing, String.Empty, " " & detail))
            Trace.Flush()
        End Sub
    End Class
End Module

''' <summary>The UDP side of the transport (basMain.udpMe); requests arrive over TCP.</summary>
Class clsUdpServer
End Class

''' <summary>Text encoding of received messages.</summary>
Enum EncodingType
    [Default]
End Enum
