Imports System.Diagnostics

Namespace ValneMexTests
    ' The limits form (basMain.fMain) is a Windows Forms form, which Mono builds only with an X
    ' display: without DISPLAY the tests start their own Xvfb, which a watcher stops once the test
    ' process has ended.
    Friend NotInheritable Class Display
        Public Shared Sub Ensure()
            SyncLock GetType(Display)
                If Environment.GetEnvironmentVariable("DISPLAY") <> String.Empty Then Return
                Dim self As Integer = Process.GetCurrentProcess().Id
                Dim number As Integer = 90 + self Mod 400
                Process.Start(New ProcessStartInfo("sh", "-c ""Xvfb :" & number & " -nolisten tcp & x=$!; while kill -0 " & self & " 2>/dev/null; do sleep 1; done; kill $x""") With {.UseShellExecute = False})
                Threading.Thread.Sleep(1500)
                Environment.SetEnvironmentVariable("DISPLAY", ":" & number)
            End SyncLock
        End Sub
    End Class
End Namespace
