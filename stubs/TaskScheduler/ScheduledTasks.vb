' Stand-in for the Task Scheduler library (namespace TaskScheduler) that wraps the Windows task
' scheduler service. Neither the service nor that library's API is here, so this keeps each saved
' task as a small text file in a folder of the user's, with only the members W8MPCL calls.

Namespace TaskScheduler

    <Flags()>
    Public Enum TaskFlags
        RunOnlyIfLoggedOn = &H2000
    End Enum

    Public MustInherit Class Trigger
    End Class

    ''' <summary>
    ''' Starts the task when the user logs on.
    ''' </summary>
    Public Class OnLogonTrigger
        Inherits Trigger
    End Class

    ''' <summary>
    ''' The scheduled tasks of this machine, one file each in Folder.
    ''' </summary>
    Public Class ScheduledTasks
        Implements IDisposable

        Public Shared ReadOnly Folder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Tasks")

        Public Sub New()
            Directory.CreateDirectory(Folder)
        End Sub

        Friend Shared Function TaskFile(name As String) As String
            Return Path.Combine(Folder, name & ".job")
        End Function

        Public Function GetTaskNames() As String()
            Dim names As New List(Of String)
            For Each file As String In Directory.GetFiles(Folder, "*.job")
                names.Add(Path.GetFileNameWithoutExtension(file))
            Next
            Return names.ToArray()
        End Function

        ''' <summary>
        ''' Nothing when no task has that name.
        ''' </summary>
        Public Function OpenTask(name As String) As Task
            If Not File.Exists(TaskFile(name)) Then Return Nothing
            Dim task As New Task(name)
            For Each line As String In File.ReadAllLines(TaskFile(name))
                Dim parts() As String = line.Split(New Char() {"="c}, 2)
                Select Case parts(0)
                    Case "ApplicationName" : task.ApplicationName = parts(1)
                    Case "Parameters" : task.Parameters = parts(1)
                    Case "Flags" : task.Flags = CType(CInt(parts(1)), TaskFlags)
                    Case "Account" : task.Account = parts(1)
                    Case "Trigger" : task.Triggers.Add(New OnLogonTrigger())
                End Select
            Next
            Return task
        End Function

        ''' <summary>
        ''' A new, unsaved task; the name must not be taken.
        ''' </summary>
        Public Function CreateTask(name As String) As Task
            If File.Exists(TaskFile(name)) Then Throw New ArgumentException("A task named " & name & " already exists.")
            Return New Task(name)
        End Function

        Public Function DeleteTask(name As String) As Boolean
            If Not File.Exists(TaskFile(name)) Then Return False
            File.Delete(TaskFile(name))
            Return True
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class Task
        Private ReadOnly Name As String
        Friend Account As String = ""
        Public Property ApplicationName As String = ""
        Public Property Parameters As String = ""
        Public Property Flags As TaskFlags
        Public ReadOnly Property Triggers As New List(Of Trigger)

        Friend Sub New(name As String)
            Me.Name = name
        End Sub

        ''' <summary>
        ''' The account the task runs as; no password is kept.
        ''' </summary>
        Public Sub SetAccountInformation(accountName As String, password As String)
            Account = accountName
        End Sub

        Public Sub Save()
            Dim lines As New List(Of String) From {"ApplicationName=" & ApplicationName, "Parameters=" & Parameters,
                "Flags=" & CInt(Flags), "Account=" & Account}
            For Each t As Trigger In Triggers
                lines.Add("Trigger=" & t.GetType().Name)
            Next
            File.WriteAllLines(ScheduledTasks.TaskFile(Name), lines)
        End Sub

        Public Sub Close()
        End Sub
    End Class

End Namespace
