' STAND-IN: the Windows Task Scheduler, for machines that are not Windows.
' The TaskScheduler package wraps the Windows Task Scheduler service, which Mono does not have
' (its TaskService throws a TypeInitializationException there). This stand-in keeps the tasks
' registered through it in the file Microsoft.Win32.TaskScheduler.tasks beside its own dll, a line
' a task (name, trigger's start and days, action's path and arguments), so that a later start of the
' program lists them again. It holds only the members that FrmMain calls. On Windows the program
' references the real package instead.
Namespace Microsoft.Win32.TaskScheduler

    Public Enum TaskRunLevel
        LUA
        Highest
    End Enum

    Public Class TaskService
        Private ReadOnly registered As New TaskFolder

        ''' <summary>Reads the tasks registered so far from the store.</summary>
        Public Sub New()
            If Not IO.File.Exists(TaskFolder.StorePath) Then Return
            For Each line As String In IO.File.ReadAllLines(TaskFolder.StorePath)
                Dim f() As String = line.Split(ControlChars.Tab)
                Dim definition As New TaskDefinition
                definition.Triggers.Add(New DailyTrigger With {.StartBoundary = DateTime.Parse(f(1), Globalization.CultureInfo.InvariantCulture), .DaysInterval = Short.Parse(f(2))})
                definition.Actions.Add(New ExecAction(f(3), f(4), Nothing))
                registered.Tasks.Add(New Task(f(0), definition))
            Next
        End Sub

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
        Friend Shared ReadOnly StorePath As String = IO.Path.ChangeExtension(GetType(TaskFolder).Assembly.Location, ".tasks")
        Public ReadOnly Property Tasks As New List(Of Task)

        ''' <summary>Registers the definition under the name, replacing a task of the same name, and saves the folder's tasks.</summary>
        Public Function RegisterTaskDefinition(name As String, definition As TaskDefinition) As Task
            Tasks.RemoveAll(Function(t) t.Name.Equals(name, StringComparison.OrdinalIgnoreCase))
            Dim registeredTask As New Task(name, definition)
            Tasks.Add(registeredTask)
            IO.File.WriteAllLines(StorePath, Tasks.Select(Function(t) String.Join(ControlChars.Tab, t.Name, t.Definition.Triggers(0).StartBoundary.ToString("s"),
                CType(t.Definition.Triggers(0), DailyTrigger).DaysInterval, t.Definition.Actions(0).Path, t.Definition.Actions(0).Arguments)))
            Return registeredTask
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
