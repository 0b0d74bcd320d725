' Wraps a task, a task context or a groupable item as a row of a tree list, with a common Id,
' parent Id and sort key. Typ picks which of the three held objects the derived properties read.
' ParentIdType decides whether a task without a parent task hangs under its context or under its
' group.
Imports ExtensionMethods
Imports Models.Grouping
Imports Models.TaskManagement

Namespace Solrotro.MyDay


    Public Class ListEntry
        Public Enum EntryTyp
            Context
            Task
            Group
        End Enum

        Public Enum ParentType
            Context
            Group
        End Enum

        Public Property Id As Guid
        ''' <summary>
        ''' Defaults to Context, so a task entry is placed under its context unless this is changed
        ''' to Group.
        ''' </summary>
        Public Property ParentIdType As ParentType = ParentType.Context
        Public ReadOnly Property ParentId As Guid?
            Get
                Select Case Typ
                    Case EntryTyp.Context
                        Return Context.ParentUID
                    Case EntryTyp.Group
                        ' A missing or empty group parent becomes NullParentGuid, so all top-level
                        ' groups share that one parent key instead of Nothing.
                        Return If(Group.Groupable_ParentId.HasValue AndAlso (Group.Groupable_ParentId <> Guid.Empty), Group.Groupable_ParentId, NullParentGuid)
                    Case EntryTyp.Task
                        Select Case ParentIdType
                            Case ParentType.Context
                                ' A task whose ParentUID equals Guid.Empty falls under its
                                ' context; otherwise it falls under its parent task. The outer If
                                ' turns a Nothing result into Guid.Empty.
                                Return If(If(TaskData.ParentUID = Guid.Empty, TaskData.ContextUID, TaskData.ParentUID), Guid.Empty)
                            Case ParentType.Group
                                Return If(If(TaskData.ParentUID = Guid.Empty, TaskData.Groupable_Id, TaskData.ParentUID), Guid.Empty)
                        End Select

                End Select

            End Get
        End Property
        Public Property Typ As EntryTyp
        Public Property Context As TaskContext
        Public Property TaskData As TaskData
        Public Property Group As IGroupable
        Public Shared Function Create(ByVal task As TaskData) As ListEntry
            Return New ListEntry(task)
        End Function
        Public Shared Function Create(ByVal context As TaskContext) As ListEntry
            Return New ListEntry(context)
        End Function

        ''' <summary>
        ''' An instance field set before any constructor body runs. Within this class it is used
        ''' only as the parent key of top-level groups.
        ''' </summary>
        Private NullParentGuid As Guid = Guid.Parse("11111111-1111-1111-1111-111111111111")
        Public Sub New()

        End Sub
        Public Sub New(ByVal task As TaskData)

            Id = task.TaskUID
            Typ = EntryTyp.Task
            TaskData = task
        End Sub
        Public Sub New(ByVal context As TaskContext)

            Id = context.ContextUID
            Typ = EntryTyp.Context
            Me.Context = context
        End Sub

        ''' <summary>
        ''' Unlike the other constructors, this one accepts Nothing and then gives Id the value
        ''' Guid.Empty.
        ''' </summary>
        Public Sub New(ByVal groupable As IGroupable)

            Typ = EntryTyp.Group
            Id = If(groupable?.Groupable_Id, Guid.Empty)
            Group = groupable
        End Sub


        ''' <summary>
        ''' Tasks sort by their numeric Id, while groups and contexts sort by Groupable_Sort. The
        ''' value 0 is returned only for a Typ outside the three cases.
        ''' </summary>
        Public ReadOnly Property Sort() As Integer
            Get
                Select Case Typ
                    Case EntryTyp.Task
                        Return TaskData.Id
                    Case EntryTyp.Group
                        Return Group.Groupable_Sort
                    Case EntryTyp.Context
                        Return Context.Groupable_Sort
                End Select
                Return 0
            End Get
        End Property
    End Class
End Namespace
