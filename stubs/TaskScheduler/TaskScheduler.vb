' STAND-IN: the Windows Task Scheduler, for machines that are not Windows.
' The TaskScheduler package wraps the Windows Task Scheduler service, which Mono does not have
' (its TaskService throws a TypeInitializationException there). This stand-in keeps the tasks
' registered through it in memory for the life of the process, and holds only the members that
' FrmMain calls. On Windows the program references the real package instead.
Namespace Microsoft.Win32.TaskScheduler

    Public Enum TaskRunLevel
        LUA
        Highest
    End Enum

    Public Class TaskService
        Private Shared ReadOnly registered As New TaskFolder

        Public ReadOnly Property RootFolder As TaskFolder
            Get
                Return registered
            End Get
        End Property

        Public Function GetFolder(folderName As String) As TaskFolder
            If folderName <> "\" Then Throw New IO.DirectoryNotFoundException(folderName)
            Return registered
        End Function

        Public Function NewTask() As TaskDefinition
            Return New TaskDefinition
        End Function

        ''' <summary>Opens the Windows Task Scheduler console there; no such console here.</summary>
        Public Sub StartSystemTaskSchedulerManager()
        End Sub
    End Class

    Public Class TaskFolder
        Public ReadOnly Property Tasks As New List(Of Task)

        ''' <summary>Registers the definition under the name, replacing a task of the same name.</summary>
        Public Function RegisterTaskDefinition(name As String, definition As TaskDefinition) As Task
            SyncLock Tasks
                Tasks.RemoveAll(Function(t) t.Name.Equals(name, StringComparison.OrdinalIgnoreCase))
                Dim registeredTask As New Task(name, definition)
                Tasks.Add(registeredTask)
                Return registeredTask
            End SyncLock
        End Function
    End Class

    Public Class Task
        Public ReadOnly Property Name As String
        Public ReadOnly Property Definition As TaskDefinition

        Public Sub New(taskName As String, taskDefinition As TaskDefinition)
            Name = taskName
            Definition = taskDefinition
        End Sub
    End Class

    Public Class TaskDefinition
        Public ReadOnly Property RegistrationInfo As New TaskRegistrationInfo
        Public ReadOnly Property Triggers As New List(Of Trigger)
        Public ReadOnly Property Actions As New List(Of ExecAction)
        Public ReadOnly Property Settings As New TaskSettings
        Public ReadOnly Property Principal As New TaskPrincipal
    End Class

    Public Class TaskRegistrationInfo
        Public Property Description As String
    End Class

    Public Class TaskSettings
        Public Property Enabled As Boolean
        Public Property WakeToRun As Boolean
        Public Property ExecutionTimeLimit As TimeSpan
        Public Property StartWhenAvailable As Boolean
        Public Property AllowDemandStart As Boolean
    End Class

    Public Class TaskPrincipal
        Public Property RunLevel As TaskRunLevel
    End Class

    Public MustInherit Class Trigger
        Public Property Enabled As Boolean = True
        Public Property StartBoundary As DateTime
    End Class

    Public Class DailyTrigger
        Inherits Trigger
        Public Property DaysInterval As Short = 1

        ''' <summary>Tells the schedule, e.g. "At 07:00 every 1 day(s), starting 2026-12-17".</summary>
        Public Overrides Function ToString() As String
            Return "At " + StartBoundary.ToString("HH:mm") + " every " + DaysInterval.ToString + " day(s), starting " + StartBoundary.ToString("yyyy-MM-dd")
        End Function
    End Class

    Public Class ExecAction
        Public ReadOnly Property Path As String
        Public ReadOnly Property Arguments As String

        Public Sub New(filePath As String, args As String, workingDir As String)
            Path = filePath
            Arguments = args
        End Sub
    End Class
End Namespace
