' Registers a Windows Task Scheduler task for an executable under a given name. It first checks
' that the file exists and, if a task with that name already exists, asks the user whether to
' replace it. Optional triggers are daily times spaced by interval minutes and a logon trigger;
' the task runs as the current user with a 30-minute limit.
Imports TaskScheduler
Imports System.IO

Public Class Schedule
    Public Shared Sub CreateSchedule(ByVal ScheduleName As String, ByVal interval As Short, ByVal OnLogin As Boolean, ByVal ExeFilePath As String, ByVal Parameter As String, ByVal Comment As String)

        'If File doesn't exist then cancel and exit
        If File.Exists(ExeFilePath) = False Then

            ' Checked before the scheduler is opened, so a missing file leaves any existing task
            ' untouched.
            Throw New Exception("The application: " & ExeFilePath & " doesn't exist. The schedule cannot be created.")
        End If

        Dim sched As New Scheduler()
        Dim myTask As Task = sched.Tasks.Item(ScheduleName)

        If Not myTask Is Nothing Then
            If MsgBox("A schedule already exist.", MsgBoxStyle.YesNo, "Overwrite current schedule?") = MsgBoxResult.Yes Then
                sched.Tasks.Delete(ScheduleName)

            Else

                ' Answering No keeps the existing task and returns silently.
                Exit Sub
            End If
        End If

        myTask = Nothing
        myTask = sched.Tasks.NewTask(ScheduleName)
        myTask.ApplicationName = ExeFilePath
        myTask.Parameters = Parameter
        myTask.Comment = Comment
        myTask.WorkingDirectory = Path.GetDirectoryName(ExeFilePath)
        myTask.Creator = "PPS"
        myTask.Flags = TaskFlags.RunIfConnectedToInternet Or TaskFlags.SystemRequired Or TaskFlags.RunOnlyIfLoggedOn
        myTask.Hidden = False
        myTask.Priority = ProcessPriorityClass.High

        Dim m As Short
        Dim h As Short
        ' Only intervals 2 to 59 generate times. With interval 15, m goes 15, 30, 45, then 60
        ' rolls over to 1:00, giving 0:15, 0:30 through 23:45; the next step makes h 24 and ends
        ' the loop, so midnight never gets a trigger.
        If interval > 1 Then
            If interval < 60 Then


                Do
                    m += interval
                    If m > 59 Then
                        h += 1
                        m -= 60
                    End If
                    If h > 23 Then
                        Exit Do
                    Else
                        myTask.Triggers.Add(New DailyTrigger(h, m))
                    End If
                Loop
            End If
        End If
        If OnLogin = True Then
            myTask.Triggers.Add(New OnLogonTrigger())
        End If

        myTask.MaxRunTime = New TimeSpan(0, 30, 0)

        myTask.Priority = ProcessPriorityClass.High


        myTask.SetAccountInformation(Environment.UserDomainName & "\" & Environment.UserName, Nothing)
        myTask.Save()
    End Sub

End Class
