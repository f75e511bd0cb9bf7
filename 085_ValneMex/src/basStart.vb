''' <summary>
''' The program's start, in stand-alone mode: it loads the settings and the RIF file and opens the
''' TCP listener on the port of the setting ServerPort; basMain.TcpAfterReceive then dispatches each
''' request.
''' </summary>
Module basStart
    Public Sub Main()
        If My.Settings.LogFile <> String.Empty Then Trace.Listeners.Add(New TextWriterTraceListener(My.Settings.LogFile))
        basMain.IsStandAlone = True
        basMain.LoadRIF(True)
        basMain.tcpMe = New clsTcpServer With {.ServerPort = My.Settings.ServerPort}
        basMain.tcpMe.Start()
        If Not basMain.tcpMe.IsListening Then
            dbg.Log("Cannot listen on port " & My.Settings.ServerPort)
            Exit Sub
        End If
        Application.Run()
    End Sub
End Module
