Imports System.Runtime.Serialization
Imports Models.TaskManagement

Namespace Solrotro.Tasks

    Public Class BoardTask
        Inherits ListTask


#Region "View stuff"
        ''' <summary>
        ''' Total of all Subtasks in Database. no matter if they are in the display or not
        ''' </summary>
        ''' <value>Amount</value>
        Public Property SubTasksCountTotal As Integer
        ''' <summary>
        ''' Total of completed Subtasks
        ''' </summary>
        ''' <value>Amount</value>
        Public Property SubTasksCountCompleted As Integer


        ''' <summary>
        ''' Total Count of simpleList entries for this task
        ''' </summary>
        ''' <value>Amount</value>
        Public Property SimpleListCountTotal As Integer
        ''' <summary>
        ''' Total Count of completed simpleList entries for this task
        ''' </summary>
        ''' <value>Amount</value>
        Public Property SimpleListCountCompleted As Integer

        ''' <summary>
        ''' Amount of feeds for this task
        ''' </summary>
        ''' <value>Amount</value>
        Public Property FeedsCount As Integer

        ''' <summary>
        ''' Amount of notes for this task
        ''' </summary>
        ''' <value>Amount</value>
        Public Property NotesCount As Integer

        Public ReadOnly Property HasSprint As Boolean
            Get
                ' True only when the base task's SprintUID holds a value; SprintName and
                ' SprintSortId are not checked.
                Return SprintUID.HasValue
            End Get
        End Property


        <DataMember>
        Public Property GroupUID As Guid?
        <DataMember>
        Public Property GroupName As String
        <DataMember>
        Public Property GroupSortId As Integer
        ''' <summary>
        ''' Internal sort order whem showing the subtasks
        ''' </summary>
        ''' <value>task of the list</value>
        Public Property InternalSort As Integer

        ''' <summary>
        ''' Defines how to display this Task in BoardView.
        ''' </summary>
        Public ReadOnly Property DisplayTyp As BoardTaskDisplayTyp
            Get
                ' IsDummy is checked first, so a dummy card that has a parent still shows as
                ' Dummy.
                If Me.IsDummy Then
                    Return BoardTaskDisplayTyp.Dummy
                ElseIf Me.ParentUID = Guid.Empty Then
                    Return BoardTaskDisplayTyp.Task
                Else
                    Return BoardTaskDisplayTyp.SubTask
                End If
            End Get
        End Property

        <DataMember>
        Public Property CustomerProjectName As String
        <DataMember>
        Public Property CustomerProjectSortId As Integer

        <DataMember>
        Public Property SprintName As String
        <DataMember>
        Public Property SprintSortId As Integer

        ''' <summary>
        ''' Indicates if this Board task is a dummy.
        ''' </summary>
        <DataMember>
        Public Property IsDummy As Boolean

#End Region


        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(lightTask As Models.TaskManagement.ListTask)
            SetBase(lightTask)
        End Sub

        ''' <summary>
        ''' Copies the base fields, the subtask and simple-list counts, grouping, internal sort and
        ''' the dummy flag. Feed and note counts and the customer-project and sprint fields are not
        ''' copied and keep this instance's values.
        ''' </summary>
        Public Overloads Sub CopyFrom(task As BoardTask)
            MyBase.CopyFrom(task)
            Me.SubTasksCountTotal = task.SubTasksCountTotal
            Me.SubTasksCountCompleted = task.SubTasksCountCompleted

            Me.SimpleListCountCompleted = task.SimpleListCountCompleted
            Me.SimpleListCountTotal = task.SimpleListCountTotal

            Me.GroupUID = task.GroupUID
            Me.GroupName = task.GroupName
            Me.GroupSortId = task.GroupSortId

            Me.InternalSort = task.InternalSort

            Me.IsDummy = task.IsDummy
        End Sub

        Public Overrides Function ToString() As String
            ' A Nothing GroupName or Name shows up as empty text in the interpolated string.
            Return $"[{Name}] T:({TypeName}) Grp:{GroupName} Sort:{InternalSort}"
        End Function

        Public Enum BoardTaskDisplayTyp
            Dummy = 0
            Task = 1
            SubTask = 2
        End Enum

    End Class

End Namespace
