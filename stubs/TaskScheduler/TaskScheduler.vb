' Stand-in for Windows Task Scheduler (namespace backupwoz.TaskScheduler; not to be had here). It
' runs nothing: each task is recorded as a text file <name>.job in the folder that the setting
' TASK_SCHEDULER_DIR names (default ~/ScheduledTasks), and a task of the same name is replaced.
' The account's password is taken and not written down.
Namespace backupwoz.TaskScheduler

    <Flags>
    Public Enum DaysOfTheWeek
        Sunday = 1
        Monday = 2
        Tuesday = 4
        Wednesday = 8
        Thursday = 16
        Friday = 32
        Saturday = 64
    End Enum

    Public MustInherit Class Trigger
        Public Property StartTime As DateTime

        ''' <summary>The trigger's lines of the task file.</summary>
        Friend MustOverride Function Describe() As String()

        Protected Function TimeLine() As String
            Return "Time=" & StartTime.ToString("HH:mm")
        End Function
    End Class

    Public Class DailyTrigger
        Inherits Trigger

        Friend Overrides Function Describe() As String()
            Return {"Trigger=Daily", TimeLine()}
        End Function
    End Class

    Public Class WeeklyTrigger
        Inherits Trigger

        Public Property Days As DaysOfTheWeek

        Friend Overrides Function Describe() As String()
            Return {"Trigger=Weekly", TimeLine(), "Days=" & Days.ToString()}
        End Function
    End Class

    Public Class MonthlyTrigger
        Inherits Trigger

        Public Property Day As Integer

        Friend Overrides Function Describe() As String()
            Return {"Trigger=Monthly", TimeLine(), "Day=" & Day}
        End Function
    End Class

    Public Class RunOnceTrigger
        Inherits Trigger

        Friend Overrides Function Describe() As String()
            Return {"Trigger=Once", TimeLine(), "Date=" & StartTime.ToString("yyyy-MM-dd")}
        End Function
    End Class

    Public Class Task
        Public ReadOnly Property Name As String
        Public Property ApplicationName As String
        Public Property Parameters As String
        Public ReadOnly Property AccountName As String
        Public ReadOnly Property Triggers As New List(Of Trigger)
        Private ReadOnly file As String

        Friend Sub New(name As String, file As String)
            Me.Name = name
            Me.file = file
        End Sub

        Public Sub SetAccountInformation(accountName As String, password As String)
            _AccountName = accountName
        End Sub

        Public Sub Save()
            Dim lines As New List(Of String) From {"Name=" & Name, "Program=" & ApplicationName, "Arguments=" & Parameters, "Account=" & AccountName}
            For Each t In Triggers
                lines.AddRange(t.Describe())
            Next
            System.IO.File.WriteAllLines(file, lines)
        End Sub
    End Class

    Public Class ScheduledTasks
        Public ReadOnly Property Folder As String = If(Environment.GetEnvironmentVariable("TASK_SCHEDULER_DIR"),
            Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "ScheduledTasks"))

        ''' <summary>A new task of this name, which replaces a task of the same name when it is saved.</summary>
        Public Function CreateTask(name As String) As Task
            Directory.CreateDirectory(Folder)
            Return New Task(name, Path.Combine(Folder, name & ".job"))
        End Function
    End Class

End Namespace
