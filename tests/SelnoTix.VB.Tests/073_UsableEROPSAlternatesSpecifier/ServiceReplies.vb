Imports System.Threading
Imports System.Windows.Forms

Namespace EROPSAlternatesTests
    ' The synchronization context of a test that runs a form of the suite on its own thread: the
    ' completions of the service clients' XxxAsync calls (AsyncServiceCall) wait for the test's
    ' thread, which runs them between the form's messages as the program's message loop would;
    ' whatever else is posted (Mono's HTTP channel answering a call that blocks the thread) runs on
    ' the thread pool, so that the form's synchronous calls do not wait for their own thread.
    Public Class ServiceReplies
        Inherits SynchronizationContext
        Implements IDisposable

        Private ReadOnly m_Completions As New Concurrent.ConcurrentQueue(Of Action)

        Public Sub New()
            WindowsFormsSynchronizationContext.AutoInstall = False
            SetSynchronizationContext(Me)
        End Sub

        Public Overrides Sub Post(ByVal d As SendOrPostCallback, ByVal state As Object)
            If d.Method.DeclaringType.FullName.Contains("AsyncServiceCall") Then
                m_Completions.Enqueue(Sub() d(state))
            Else
                ThreadPool.QueueUserWorkItem(Sub(s) d(s), state)
            End If
        End Sub

        ' Runs the completions and the form's messages until the condition holds, within 30 seconds.
        Public Sub RunUntil(ByVal done As Func(Of Boolean), ByVal what As String)
            Dim deadline = DateTime.UtcNow.AddSeconds(30)
            While Not done()
                Assert.True(DateTime.UtcNow < deadline, "timed out waiting for " & what)
                Dim completion As Action = Nothing
                While m_Completions.TryDequeue(completion)
                    completion()
                End While
                Application.DoEvents()
                Thread.Sleep(20)
            End While
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            SetSynchronizationContext(Nothing)
        End Sub
    End Class
End Namespace
