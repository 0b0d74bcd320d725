' Carries one task of a board together with display data taken from related records: creator,
' editor, state, type, customer, event, business, department, project, bucket and parent task.
' Apart from the computed HasLinks flag, the class holds no logic beyond moving values between
' instances. RefreshData overwrites an existing instance in place from another one, while GetCopy
' builds a new instance. Both transfer the same full set of 49 writable properties, so a property
' added here must be added to both methods to survive either path.
Imports ExtensionMethods
Imports HumanResourcesEnums

Namespace Solrotro

    ''' <summary>
    ''' Eine Aufgabe innerhalb eines ToDo-Boards
    ''' </summary>
    Public Class ProjectTaskData

        ''' <summary>
        ''' TaskUID is a plain Guid, so a new instance starts at Guid.Empty until a caller sets it.
        ''' </summary>
        Public Property TaskUID() As System.Guid
        Public Property Name() As String
        Public Property Text() As String
        Public Property SortPrefix() As String
        Public Property SortID() As Integer
        Public Property Priority() As TaskPrioritäten
        Public Property Color() As Integer
        Public Property FolderUID() As System.Guid
        Public Property Marker() As TaskMarkierungen
        ''' <summary>
        ''' Nullable Guid fields such as TeamUID use Nothing for an absent link, whereas the plain
        ''' Guid fields can only fall back to Guid.Empty.
        ''' </summary>
        Public Property TeamUID() As System.Nullable(Of System.Guid)

        ' Ersteller
        Public Property CreatorUID() As System.Guid
        Public Property CreatorName() As String
        Public Property CreatorShortName() As String
        ''' <summary>
        ''' Icons are byte arrays, and every assignment of them in this class passes the array
        ''' reference, so several instances can share one array.
        ''' </summary>
        Public Property CreatorIcon() As Byte()
        Public Property CreationDate() As Date

        ' Bearbeiter
        Public Property EditorUID() As System.Nullable(Of System.Guid)
        Public Property EditorName() As String
        Public Property EditorShortName() As String
        Public Property EditorIcon() As Byte()

        ' Status
        Public Property StateUID() As System.Nullable(Of System.Guid)
        Public Property StateName() As String
        Public Property StateIcon() As Byte()
        Public Property StateSortID() As Integer
        Public Property StateInternal() As AufgabenStatusInternals

        ' Sprint - falls Team ein Scrum-Team ist
        Public Property SprintUID() As System.Nullable(Of System.Guid)
        Public Property TypeUID() As System.Nullable(Of System.Guid)
        Public Property TypeIcon() As Byte()

        Public Property NotesCount() As Integer
        Public Property FeedsCount() As Integer
        ''' <summary>
        ''' Each completed count and its total are set independently; nothing in this class relates
        ''' one to the other.
        ''' </summary>
        Public Property SubTasksCountTotal() As Integer
        Public Property SubTasksCountCompleted() As Integer
        Public Property SimpleListItemCountTotal() As Integer
        Public Property SimpleListItemCountCompleted() As Integer

        ''' <summary>
        ''' HasLinks is evaluated on every read and has no setter, so neither RefreshData nor
        ''' GetCopy copies it; its value follows from the four link fields they do copy.
        ''' </summary>
        Public ReadOnly Property HasLinks() As Boolean
            Get
                ' Nullable links count when they hold a value, Guid links when they differ from
                ' Guid.Empty. For example, CustomerUID and EventUID Nothing, BusinessUID
                ' Guid.Empty and DepartmentUID set gives True, while all four empty gives False.
                ' CustomerProjectUID, BucketUID and ParentTaskUID play no part.
                Return CustomerUID.HasValue OrElse EventUID.HasValue OrElse BusinessUID <> Guid.Empty OrElse DepartmentUID <> Guid.Empty
            End Get
        End Property

        Public Property CustomerUID() As System.Nullable(Of System.Guid)
        ''' <summary>
        ''' The name fields are stored separately from their UIDs, so the class does not keep a name
        ''' in step with its UID.
        ''' </summary>
        Public Property CustomerName() As String

        Public Property EventUID() As System.Nullable(Of System.Guid)
        Public Property EventName() As String

        ' Auftraggeber: Ausblenden, wenn Unternehmen = Auftraggeber
        Public Property BusinessUID() As System.Guid
        Public Property BusinessName() As String

        ' Auftraggeber-Agentur: Ausblenden, wenn Agentur gleich Auftraggeber
        Public Property DepartmentUID() As System.Guid
        Public Property DepartmentName() As String

        ' Projekt
        Public Property CustomerProjectUID() As System.Guid
        Public Property CustomerProjectName() As String

        ' NotizBucket
        Public Property BucketUID() As System.Nullable(Of System.Guid)
        Public Property BucketName() As String
        ''' <summary>
        ''' BucketSortID is an Integer and stays 0 by default even while BucketUID is Nothing.
        ''' </summary>
        Public Property BucketSortID() As Integer

        ' Übergeordnete Aufgabe
        Public Property ParentTaskUID() As System.Nullable(Of System.Guid)
        Public Property ParentTaskName() As String

        ' Interne Sortierung
        Public Property InternalSort() As Integer


        ''' <summary>
        ''' Copies every writable property of data onto this instance, one assignment per property.
        ''' A Nothing argument throws a NullReferenceException at the first read. Passing Me writes
        ''' each value back unchanged.
        ''' </summary>
        Public Sub RefreshData(ByVal data As ProjectTaskData)
            Me.BucketName = data.BucketName
            Me.BucketSortID = data.BucketSortID
            Me.BucketUID = data.BucketUID
            Me.BusinessName = data.BusinessName
            Me.BusinessUID = data.BusinessUID
            Me.Color = data.Color
            Me.CreationDate = data.CreationDate
            Me.CreatorIcon = data.CreatorIcon
            Me.CreatorName = data.CreatorName
            Me.CreatorShortName = data.CreatorShortName
            Me.CreatorUID = data.CreatorUID
            Me.CustomerName = data.CustomerName
            Me.CustomerProjectName = data.CustomerProjectName
            Me.CustomerProjectUID = data.CustomerProjectUID
            Me.CustomerUID = data.CustomerUID
            Me.DepartmentName = data.DepartmentName
            Me.DepartmentUID = data.DepartmentUID
            Me.EditorIcon = data.EditorIcon
            Me.EditorName = data.EditorName
            Me.EditorShortName = data.EditorShortName
            Me.EditorUID = data.EditorUID
            Me.EventName = data.EventName
            Me.EventUID = data.EventUID
            Me.FeedsCount = data.FeedsCount
            Me.FolderUID = data.FolderUID
            Me.InternalSort = data.InternalSort
            Me.Marker = data.Marker
            Me.Name = data.Name
            Me.NotesCount = data.NotesCount
            Me.ParentTaskName = data.ParentTaskName
            Me.ParentTaskUID = data.ParentTaskUID
            Me.Priority = data.Priority
            Me.SimpleListItemCountCompleted = data.SimpleListItemCountCompleted
            Me.SimpleListItemCountTotal = data.SimpleListItemCountTotal
            Me.SortID = data.SortID
            Me.SortPrefix = data.SortPrefix
            Me.SprintUID = data.SprintUID
            Me.StateIcon = data.StateIcon
            Me.StateInternal = data.StateInternal
            Me.StateName = data.StateName
            Me.StateSortID = data.StateSortID
            Me.StateUID = data.StateUID
            Me.SubTasksCountCompleted = data.SubTasksCountCompleted
            Me.SubTasksCountTotal = data.SubTasksCountTotal
            ' TaskUID is overwritten as well, so refreshing from a different task turns this
            ' object into that task rather than merging the two.
            Me.TaskUID = data.TaskUID
            Me.TeamUID = data.TeamUID
            Me.Text = data.Text
            ' After this method the icon properties refer to the same arrays as data, not to
            ' copies of them.
            Me.TypeIcon = data.TypeIcon
            Me.TypeUID = data.TypeUID
        End Sub

        ''' <summary>
        ''' Returns a separate ProjectTaskData with every writable property set to this instance's
        ''' values. Value-type fields and strings cannot be changed through the other instance
        ''' afterwards, but the byte array icons remain shared with the source.
        ''' </summary>
        Public Function GetCopy() As ProjectTaskData
            ' The parameterless constructor leaves every field at its default before each one is
            ' overwritten below.
            Dim _newData As New ProjectTaskData
            With Me
                _newData.BucketName = .BucketName
                _newData.BucketSortID = .BucketSortID
                _newData.BucketUID = .BucketUID
                _newData.BusinessName = .BusinessName
                _newData.BusinessUID = .BusinessUID
                _newData.Color = .Color
                _newData.CreationDate = .CreationDate
                ' Only the array reference is copied, so changing a byte in the copy's CreatorIcon
                ' changes the source's CreatorIcon too.
                _newData.CreatorIcon = .CreatorIcon
                _newData.CreatorName = .CreatorName
                _newData.CreatorShortName = .CreatorShortName
                _newData.CreatorUID = .CreatorUID
                _newData.CustomerName = .CustomerName
                _newData.CustomerProjectName = .CustomerProjectName
                _newData.CustomerProjectUID = .CustomerProjectUID
                _newData.CustomerUID = .CustomerUID
                _newData.DepartmentName = .DepartmentName
                _newData.DepartmentUID = .DepartmentUID
                _newData.EditorIcon = .EditorIcon
                _newData.EditorName = .EditorName
                _newData.EditorShortName = .EditorShortName
                _newData.EditorUID = .EditorUID
                _newData.EventName = .EventName
                _newData.EventUID = .EventUID
                _newData.FeedsCount = .FeedsCount
                _newData.FolderUID = .FolderUID
                _newData.InternalSort = .InternalSort
                _newData.Marker = .Marker
                _newData.Name = .Name
                _newData.NotesCount = .NotesCount
                _newData.ParentTaskName = .ParentTaskName
                _newData.ParentTaskUID = .ParentTaskUID
                _newData.Priority = .Priority
                _newData.SimpleListItemCountCompleted = .SimpleListItemCountCompleted
                _newData.SimpleListItemCountTotal = .SimpleListItemCountTotal
                _newData.SortID = .SortID
                _newData.SortPrefix = .SortPrefix
                _newData.SprintUID = .SprintUID
                _newData.StateIcon = .StateIcon
                _newData.StateInternal = .StateInternal
                _newData.StateName = .StateName
                _newData.StateSortID = .StateSortID
                _newData.StateUID = .StateUID
                _newData.SubTasksCountCompleted = .SubTasksCountCompleted
                _newData.SubTasksCountTotal = .SubTasksCountTotal
                ' The copy keeps the same TaskUID, so it identifies the same task as the source.
                _newData.TaskUID = .TaskUID
                _newData.TeamUID = .TeamUID
                _newData.Text = .Text
                _newData.TypeIcon = .TypeIcon
                _newData.TypeUID = .TypeUID
            End With
            ' HasLinks on the returned copy matches the source, since all four fields it reads
            ' were copied.
            Return _newData
        End Function

    End Class


End Namespace
