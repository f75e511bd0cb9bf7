' Stand-in for the Task Scheduler 1.0 class library (namespace TaskScheduler: Scheduler, Task, TaskFlags,
' DailyTrigger, OnLogonTrigger), which wraps the Windows Task Scheduler; neither is on this machine.
' Only the members SelnoTix.Legacy.Schedule calls. Each task is kept as a text file <name>.job in
' Scheduler.TasksFolder; nothing here runs the tasks.

''' <summary>The scheduler of this machine: its folder of tasks.</summary>
Public Class Scheduler
    Public Shared Property TasksFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "TaskScheduler", "Tasks")

    Public ReadOnly Property Tasks As New TaskList()
End Class

''' <summary>The tasks of the scheduler, by name.</summary>
Public Class TaskList
    Private Shared Function FileOf(name As String) As String
        Return Path.Combine(Scheduler.TasksFolder, name & ".job")
    End Function

    ''' <summary>The saved task of that name, or Nothing.</summary>
    Default Public ReadOnly Property Item(name As String) As Task
        Get
            If Not File.Exists(FileOf(name)) Then Return Nothing
            Return Task.Load(FileOf(name))
        End Get
    End Property

    Public Sub Delete(name As String)
        File.Delete(FileOf(name))
    End Sub

    ''' <summary>A new task; it is kept once saved.</summary>
    Public Function NewTask(name As String) As Task
        Return New Task(FileOf(name))
    End Function
End Class

<Flags>
Public Enum TaskFlags
    Interactive = &H1
    DeleteWhenDone = &H2
    Disabled = &H4
    StartOnlyIfIdle = &H10
    KillOnIdleEnd = &H20
    DontStartIfOnBatteries = &H40
    KillIfGoingOnBatteries = &H80
    RunOnlyIfDocked = &H100
    Hidden = &H200
    RunIfConnectedToInternet = &H400
    RestartOnIdleResume = &H800
    SystemRequired = &H1000
    RunOnlyIfLoggedOn = &H2000
End Enum

Public MustInherit Class Trigger
End Class

''' <summary>Starts the task every day at a time.</summary>
Public Class DailyTrigger
    Inherits Trigger
    Public ReadOnly Property StartHour As Short
    Public ReadOnly Property StartMinute As Short

    Public Sub New(hour As Short, minutes As Short)
        StartHour = hour
        StartMinute = minutes
    End Sub

    Public Overrides Function ToString() As String
        Return String.Format("Daily {0:00}:{1:00}", StartHour, StartMinute)
    End Function
End Class

''' <summary>Starts the task when the user logs on.</summary>
Public Class OnLogonTrigger
    Inherits Trigger

    Public Overrides Function ToString() As String
        Return "OnLogon"
    End Function
End Class

''' <summary>One scheduled task; Save writes it to its file.</summary>
Public Class Task
    Private ReadOnly m_File As String

    Friend Sub New(file As String)
        m_File = file
    End Sub

    Public Property ApplicationName As String
    Public Property Parameters As String
    Public Property Comment As String
    Public Property WorkingDirectory As String
    Public Property Creator As String
    Public Property Flags As TaskFlags
    Public Property Hidden As Boolean
    Public Property Priority As ProcessPriorityClass = ProcessPriorityClass.Normal
    Public Property MaxRunTime As TimeSpan
    Public ReadOnly Property AccountName As String
    Public ReadOnly Property Triggers As New List(Of Trigger)

    ''' <summary>The account the task runs as; a password of Nothing keeps none.</summary>
    Public Sub SetAccountInformation(accountName As String, password As String)
        _AccountName = accountName
    End Sub

    Public Sub Save()
        Directory.CreateDirectory(Path.GetDirectoryName(m_File))
        Dim lines As New List(Of String) From {
            "ApplicationName=" & ApplicationName, "Parameters=" & Parameters, "Comment=" & Comment,
            "WorkingDirectory=" & WorkingDirectory, "Creator=" & Creator, "Flags=" & CInt(Flags),
            "Hidden=" & Hidden, "Priority=" & CInt(Priority), "MaxRunTime=" & MaxRunTime.ToString(),
            "AccountName=" & AccountName}
        For Each t In Triggers
            lines.Add("Trigger=" & t.ToString())
        Next
        File.WriteAllLines(m_File, lines)
    End Sub

    Friend Shared Function Load(file As String) As Task
        Dim t As New Task(file)
        For Each line In IO.File.ReadAllLines(file)
            Dim key = line.Substring(0, line.IndexOf("="c)), value = line.Substring(line.IndexOf("="c) + 1)
            Select Case key
                Case "ApplicationName" : t.ApplicationName = value
                Case "Parameters" : t.Parameters = value
                Case "Comment" : t.Comment = value
                Case "WorkingDirectory" : t.WorkingDirectory = value
                Case "Creator" : t.Creator = value
                Case "Flags" : t.Flags = CType(CInt(value), TaskFlags)
                Case "Hidden" : t.Hidden = CBool(value)
                Case "Priority" : t.Priority = CType(CInt(value), ProcessPriorityClass)
                Case "MaxRunTime" : t.MaxRunTime = TimeSpan.Parse(value)
                Case "AccountName" : t._AccountName = value
                Case "Trigger"
                    If value = "OnLogon" Then
                        t.Triggers.Add(New OnLogonTrigger())
                    Else
                        Dim hm = value.Substring(6).Split(":"c)
                        t.Triggers.Add(New DailyTrigger(CShort(hm(0)), CShort(hm(1))))
                    End If
            End Select
        Next
        Return t
    End Function
End Class
