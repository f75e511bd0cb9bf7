Imports Microsoft.Win32
Imports System.ServiceProcess

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Public Class GroupUploadService
    Inherits System.ServiceProcess.ServiceBase
    Dim components As System.ComponentModel.IContainer


    Public Sub New()
        MyBase.New()

        'This call is required by the Windows.Forms Component Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    GetTimerInterval()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ' The main entry point for the process
    <MTAThread()>
    <System.Diagnostics.DebuggerNonUserCode()>
    Public Shared Sub Main()
        Dim runService As System.ServiceProcess.ServiceBase = New GroupUploadService

        System.ServiceProcess.ServiceBase.Run(New System.ServiceProcess.ServiceBase() {runService})
    End Sub

    ' Required method for Designer support - do not modify 
    ' the contents of this method in the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        '
        'GroupUploadService
        '
        Me.ServiceName = "GroupUploadService"

    End Sub

  Public thisTimer As System.Timers.Timer

#Region "Threaded Code"
  Public Delegate Sub OnStartDelegate()
  Public Delegate Sub OnStopDelegate()


  ''' <summary>
  ''' OnStart returns at once and runs the work on a thread-pool thread, so the service control
  ''' manager does not wait for the first upload.
  ''' </summary>
  Protected Overloads Overrides Sub OnStart(ByVal args() As String)
    Dim d As OnStartDelegate = New OnStartDelegate(AddressOf OnStartAsynch)
    ' Both OnStart and OnStop use OnStopCallback. The callback only ends whatever delegate was
    ' passed as the state.
    d.BeginInvoke(New AsyncCallback(AddressOf OnStopCallback), d)
  End Sub

  Protected Overloads Overrides Sub OnStop()
    Dim d As OnStopDelegate = New OnStopDelegate(AddressOf OnStopAsynch)
    d.BeginInvoke(New AsyncCallback(AddressOf OnStopCallback), d)
  End Sub

  ' perform the work that should be done on a seperate thread.  monitor the shared
  ' variable to see if the service wants to terminate prematurely
  Private Sub OnStartAsynch()
    'start a timer to execute the rest of the tasks
    thisTimer = New System.Timers.Timer()
    thisTimer.Enabled = True
    ' Interval is in milliseconds.
    thisTimer.Interval = GetTimerInterval
    thisTimer.AutoReset = True

    AddHandler thisTimer.Elapsed, AddressOf thisTimer_Tick

    thisTimer.Start()
    'Do at least the first execution
    DoNextExecution()
  End Sub

  Private Sub OnStopAsynch()
    SyncLock Me
      If thisTimer IsNot Nothing Then
        thisTimer.Dispose()
        thisTimer = Nothing
      End If
    End SyncLock
  End Sub

  ' the complement to BeginInvoke is EndInvoke.  EndInvoke must always be called
  ' to release resources.  Callback is a standard AsyncCallback delegate.  ar
  ' is the state object.
  Private Sub OnStartCallback(ByVal ar As IAsyncResult)
    ar.AsyncState.EndInvoke(ar)
  End Sub

  ''' <summary>
  ''' AsyncState holds the delegate passed to BeginInvoke, so EndInvoke is late-bound to that
  ''' delegate and rethrows any exception from the call.
  ''' </summary>
  Private Sub OnStopCallback(ByVal ar As IAsyncResult)
    ar.AsyncState.EndInvoke(ar)
  End Sub

  Private Sub thisTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs)
    ' perform the next execution cycle
    DoNextExecution()
  End Sub

  Public Sub DoNextExecution()
    Dim t As GroupUploadManager
    ' The lock keeps the first run from OnStartAsynch and timer ticks from overlapping. The timer
    ' is stopped during the run, so the next interval is counted from the end of a run, not from
    ' its start.
    SyncLock Me 'To make sure there is no overlap, the sync lock allows the thread to handle the jobs in the sequence as they come.
      If thisTimer Is Nothing Then Return
      thisTimer.Stop()
      Try
        t = New GroupUploadManager()
        t.Process()
      Finally
        thisTimer.Start()
      End Try
    End SyncLock
  End Sub
#End Region
  Private Function GetTimerInterval() As Integer
    Dim retVal As Integer
    ' 24 * 60 * 60 * 1000 = 86,400,000 ms, which fits in an Integer.
    Dim DefaultInterval As Integer = 24 * 60 * 60 * 1000 '24 Hours

    Using group As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\SELNOTIX\PPS8\CurrentVersion\Common\InstallRoot", False)
    If group Is Nothing Then Return DefaultInterval

    'Go through value names for the appropriate instance; go through its value/name pairs. Collect data dependening on Value Names

    Dim ValueNames() As String = group.GetValueNames

    ' If the value is missing, retVal stays 0 and the 24-hour default is kept.
    For Each ValueName In ValueNames
      If ValueName = "GroupUploadInterval" Then
        'Get the value
        retVal = CInt(group.GetValue(ValueName))
        Exit For
      End If
    Next
    End Using

    ' Zero or negative minutes also keep the default. For example, 30 gives 30 * 60 * 1000 =
    ' 1,800,000 ms.
    If retVal > 0 Then
      ' convert the value, given in minutes, to miliseconds (60 * 1000)
      DefaultInterval = retVal * 60 * 1000
    End If

    Return DefaultInterval
  End Function

End Class
