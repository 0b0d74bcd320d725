Imports System.Drawing
Imports ExtensionMethods
Imports HumanResourcesEnums
Imports Models.Grouping

Namespace TaskManagement

  ''' <summary>
  ''' A task row for the task-management screens, built on ListTask. It adds display, people,
  ''' sprint, effort and history fields and implements six grouping interfaces.
  ''' </summary>
  Public Class TaskData
    Inherits ListTask
    Implements IDisposable
    Implements Grouping.IDateGroupable
    Implements Grouping.IStateGroupable
    Implements Grouping.ITypeGroupable
    Implements Grouping.ITaskContextGroupable
    Implements Grouping.ITaskFolderGroupable
    Implements Grouping.ICustomerProjectGroupable

    ''' <summary>
    ''' Backs Day only. Nothing in this class derives it from the planned or start dates, and
    ''' CopyFrom copies it through the Day property.
    ''' </summary>
    Private _Day As Date?

    Private _Reminder As Date?

    ''' <summary>
    ''' Text, RTFText and HTMLText each have their own field, and no setter here converts one into
    ''' another, so setting one leaves the other two unchanged.
    ''' </summary>
    Private _Text As String
    Private _RTFText As String
    Private _NumberOfAttachments As Integer


    Private _TicketId As String

    Private _AssistentName As String

    ''' <summary>
    ''' Shared by ContextColor and Groupable_TaskContextColor, so a write through either property is
    ''' seen by both.
    ''' </summary>
    Private _ContextColor As Int32
    ''' <summary>
    ''' Shared by ContextName and Groupable_TaskContextName; the two properties always return the
    ''' same value.
    ''' </summary>
    Private _ContextName As String
    Private _ContextShortName As String
    ''' <summary>
    ''' Shared by ParentContextUID and Groupable_TaskContextParentId. CopyFrom assigns neither, so a
    ''' copy keeps this instance's parent context.
    ''' </summary>
    Private _ParentContextUID As Guid?
    ''' <summary>
    ''' Shared by ContextSortId and Groupable_TaskContextSort, and like the parent id it is not
    ''' taken over by CopyFrom.
    ''' </summary>
    Private _ContextSortId As Int32

    ''' <summary>
    ''' A plain Boolean flag. This class gives no meaning to True or False and passes the value
    ''' through unchanged.
    ''' </summary>
    Private _CreatorGender As Boolean
    Private _CreatorCategory As MitarbeiterKategorie

    Private _CustomerName As String
    Private _CustomerContactPersonName As String

    ''' <summary>
    ''' Shared by CustomerProjectName and Groupable_CustomerProjectName, so copying the grouping
    ''' name in CopyFrom also fills CustomerProjectName.
    ''' </summary>
    Private _CustomerProjectName As String
    ''' <summary>
    ''' Reached only through Groupable_CustomerProjectSort; no property with a plain name exposes
    ''' it.
    ''' </summary>
    Private _CustomerProjectSortId As Integer

    Private _EditorDepartmentColor As Integer
    Private _EditorDepartmentShortName As String
    Private _EditorFactoryColor As Integer
    Private _EditorFactoryShortName As String
    Private _EditorGender As Boolean
    Private _EditorCategory As MitarbeiterKategorie
    ''' <summary>
    ''' A separate integer from the inherited EditorUID. CopyFrom copies EditorUID but not this
    ''' field, so the two can describe different editors after a copy.
    ''' </summary>
    Private _EditorId As Integer

    Private _ObserverName As String

    Private _TeamColor As Integer
    Private _TeamName As String

    ''' <summary>
    ''' Reached only through Groupable_TaskFolderColor, which is how the project color doubles as
    ''' the folder color.
    ''' </summary>
    Private _ProjectColor As Integer
    ''' <summary>
    ''' Held by reference. The folder icon getter hands out this same array, so a caller that
    ''' changes its bytes changes what this instance returns.
    ''' </summary>
    Private _ProjectIcon As Byte()
    ''' <summary>
    ''' Shared by ProjectName and Groupable_TaskFolderName, so the project name is also the folder
    ''' group name.
    ''' </summary>
    Private _ProjectName As String
    Private _ProjectShortName As String
    ''' <summary>
    ''' Reached only through Groupable_TaskFolderSort, and CopyFrom does not assign it.
    ''' </summary>
    Private _ProjectSortId As Int32

    Private _RoomReservationName As String

    Private _TaskDepartmentColor As Integer
    Private _TaskDepartmentShortName As String
    Private _TaskDepartmentSortId As Integer
    Private _TaskFactoryColor As Integer
    Private _TaskFactoryShortName As String
    Private _TaskFactorySortId As Integer

    Private _SprintName As String

    Private _SprintColor As Integer

    ''' <summary>
    ''' Written only by its own property. SetSprintData and CopyFrom both leave it as it was, so it
    ''' can disagree with SprintUID after either call.
    ''' </summary>
    Private _SprintState As SprintStatuswerte

    Private _SprintSortId As Integer

    Private _StoryName As String

    Private _RoadmapName As String

    ''' <summary>
    ''' Written by its setter and also by the PlannedStart and PlannedEnd setters through the
    ''' property; whichever assignment runs last decides the value.
    ''' </summary>
    Private _PlannedDuration As Double
    Private _PlannedDurationDays As Double
    Private _PlannedCosts As Double
    Private _DisplayState As TaskAnzeigeStatus
    ''' <summary>
    ''' Lower-case backing fields for the planned dates. The date setters write them first and then
    ''' test both for a value before recomputing the durations.
    ''' </summary>
    Private _plannedEnd As Date?
    Private _plannedStart As Date?

    ''' <summary>
    ''' Actual duration in the same shape as the planned pair. No setter here derives it from
    ''' StartDate, EndDate or the planned dates.
    ''' </summary>
    Private _Duration As Double
    ''' <summary>
    ''' Set independently of Duration; nothing in this class keeps it equal to Duration divided by
    ''' 24.
    ''' </summary>
    Private _DurationDays As Double
    Private _Costs As Double
    Private _Price As Double

    ''' <summary>
    ''' The last comment and last edit fields are filled only through their own properties. CopyFrom
    ''' copies none of them, so a copy keeps this instance's history values.
    ''' </summary>
    Private _LastCommentDay As Date?
    Private _LastCommentBy As String
    Private _LastCommentByFoto As Byte()

    Private _LastEdit As Date?
    Private _LastEditBy As String
    Private _LastEditByFoto As Byte()

    Private _EventName As String

    ''' <summary>
    ''' Separate from the planned dates. Groupable_Date reads PlannedStart, not this field, and
    ''' CopyFrom does not copy StartDate or EndDate.
    ''' </summary>
    Private _StartDate As Date?
    Private _EndDate As Date?

    Private _Step As Integer

    Private _Privacy As PrivatStatus
    Private _NotificationLevel As NotificationLevel
    Private _HTMLText As String

    Private _NotesCount As Integer

    Private _FeedsCount As Integer

    ''' <summary>
    ''' Stored as given. Nothing here checks that the completed count stays at or below this total,
    ''' or that either is non-negative.
    ''' </summary>
    Private _TotalSimpleListItemCount As Integer

    Private _CompletedSimpleListItemCount As Integer

    ''' <summary>
    ''' Backing fields for the IDateGroupable keys other than the date itself; only their own
    ''' properties write them.
    ''' </summary>
    Private _Groupable_Type As Grouping.DateGroupingTypes

    Private _Groupable_Id As Guid?

    Private _Groupable_ParentId As Guid?

    ''' <summary>
    ''' Both constructors hand SetBase a ListTask. This one creates a fresh one, so a caller with no
    ''' existing task still gets a base object to work on.
    ''' </summary>
    Public Sub New()
      Me.SetBase(New Models.TaskManagement.ListTask)
    End Sub

    ''' <summary>
    ''' lightTask goes to SetBase without a null check. The parameterless constructor passes a new
    ''' ListTask instead.
    ''' </summary>
    Public Sub New(ByVal lightTask As Models.TaskManagement.ListTask)
      ' Only the inherited part is supplied from lightTask. This constructor fills none of the
      ' fields declared in this class, which keep their default values until set.
      Me.SetBase(lightTask)
    End Sub

    Public Property Day() As Date?
      Get
        Return Me._Day
      End Get
      Set(ByVal value As Date?)
        Me._Day = value
      End Set
    End Property

    Public Property Reminder() As Date?
      Get
        Return Me._Reminder
      End Get
      Set(ByVal value As Date?)
        Me._Reminder = value
      End Set
    End Property

    Public Property Text() As String
      Get
        Return Me._Text
      End Get
      Set(ByVal value As String)
        Me._Text = value
      End Set
    End Property

    Public Property RTFText As String

      Get
        Return Me._RTFText
      End Get
      Set(ByVal value As String)
        Me._RTFText = value
      End Set
    End Property

    ''' <summary>
    ''' Not part of CopyFrom, so a copy keeps this instance's attachment count.
    ''' </summary>
    Public Property NumberOfAttachments As Integer

      Get
        Return Me._NumberOfAttachments
      End Get
      Set(ByVal value As Integer)
        Me._NumberOfAttachments = value
      End Set
    End Property

    Public Property TicketId() As String
      Get
        Return Me._TicketId
      End Get
      Set(ByVal value As String)
        Me._TicketId = value
      End Set
    End Property

    ''' <summary>
    ''' Not part of CopyFrom either; a copy keeps this instance's assistant name.
    ''' </summary>
    Public Property AssistentName As String
      Get
        Return Me._AssistentName
      End Get
      Set(ByVal value As String)
        Me._AssistentName = value
      End Set
    End Property

    ''' <summary>
    ''' The context color, name, parent id and sort are plain stored values. Nothing here derives
    ''' them from ContextUID.
    ''' </summary>
    Public Property Groupable_TaskContextColor As Int32 Implements ITaskContextGroupable.Groupable_TaskContextColor
      Get
        Return Me._ContextColor
      End Get
      Set(ByVal value As Int32)
        Me._ContextColor = value
      End Set
    End Property

    ''' <summary>
    ''' Writing here changes ContextName as well, since both read and write _ContextName.
    ''' </summary>
    Public Property Groupable_TaskContextName As String Implements ITaskContextGroupable.Groupable_TaskContextName
      Get
        Return Me._ContextName
      End Get
      Set(ByVal value As String)
        Me._ContextName = value
      End Set
    End Property

    ''' <summary>
    ''' Has its own field, unlike the context name and color. CopyFrom copies it directly.
    ''' </summary>
    Public Property ContextShortName() As String
      Get
        Return Me._ContextShortName
      End Get
      Set(ByVal value As String)
        Me._ContextShortName = value
      End Set
    End Property

    ''' <summary>
    ''' Because this field is shared, CopyFrom fills ContextName through Groupable_TaskContextName
    ''' without naming it.
    ''' </summary>
    Public Property ContextName() As String
      Get
        Return Me._ContextName
      End Get
      Set(ByVal value As String)
        Me._ContextName = value
      End Set
    End Property

    ''' <summary>
    ''' Same shared field as Groupable_TaskContextColor; CopyFrom fills it through that property.
    ''' </summary>
    Public Property ContextColor() As Int32
      Get
        Return Me._ContextColor
      End Get
      Set(ByVal value As Int32)
        Me._ContextColor = value
      End Set
    End Property

    ''' <summary>
    ''' Same field as Groupable_TaskContextSort. Since CopyFrom assigns neither, the context sort
    ''' survives a copy unchanged.
    ''' </summary>
    Public Property ContextSortId() As Int32
      Get
        Return Me._ContextSortId
      End Get
      Set(ByVal value As Int32)
        Me._ContextSortId = value
      End Set
    End Property

    Public Property ParentContextUID() As Guid?
      Get
        Return Me._ParentContextUID
      End Get
      Set(ByVal value As Guid?)
        Me._ParentContextUID = value
      End Set
    End Property

    ''' <summary>
    ''' CopyFrom fills this through Groupable_CustomerProjectName, which writes the same field.
    ''' </summary>
    Public Property CustomerProjectName() As String
      Get
        Return Me._CustomerProjectName
      End Get
      Set(ByVal value As String)
        Me._CustomerProjectName = value
      End Set
    End Property

    ''' <summary>
    ''' Same field as Groupable_TaskFolderName, so renaming the project renames the folder group and
    ''' the reverse.
    ''' </summary>
    Public Property ProjectName() As String
      Get
        Return Me._ProjectName
      End Get
      Set(ByVal value As String)
        Me._ProjectName = value
      End Set
    End Property

    ''' <summary>
    ''' A write here changes ParentContextUID too, and the reverse.
    ''' </summary>
    Public Property Groupable_TaskContextParentId As Guid? Implements ITaskContextGroupable.Groupable_TaskContextParentId
      Get
        Return Me._ParentContextUID
      End Get
      Set(ByVal value As Guid?)
        Me._ParentContextUID = value
      End Set
    End Property

    Public Property Groupable_TaskContextSort As Int32 Implements ITaskContextGroupable.Groupable_TaskContextSort
      Get
        Return Me._ContextSortId
      End Get
      Set(ByVal value As Int32)
        Me._ContextSortId = value
      End Set
    End Property

    Public Property CreatorGender() As Boolean
      Get
        Return Me._CreatorGender
      End Get
      Set(ByVal value As Boolean)
        Me._CreatorGender = value
      End Set
    End Property

    Public Property CreatorCategory() As MitarbeiterKategorie
      Get
        Return Me._CreatorCategory
      End Get
      Set(ByVal value As MitarbeiterKategorie)
        Me._CreatorCategory = value
      End Set
    End Property

    ''' <summary>
    ''' Only the inherited CustomerId is copied by CopyFrom. This name is not, so after a copy it
    ''' may belong to the previous customer.
    ''' </summary>
    Public Property CustomerName() As String
      Get
        Return Me._CustomerName
      End Get
      Set(ByVal value As String)
        Me._CustomerName = value
      End Set
    End Property

    ''' <summary>
    ''' As with CustomerName, CopyFrom copies CustomerContactPersonId but not this name.
    ''' </summary>
    Public Property CustomerContactPersonName() As String
      Get
        Return Me._CustomerContactPersonName
      End Get
      Set(ByVal value As String)
        Me._CustomerContactPersonName = value
      End Set
    End Property

    ''' <summary>
    ''' The customer project name and sort are stored here, while Groupable_CustomerProjectId
    ''' returns the inherited CustomerProjectId. The two are not kept in step by this class.
    ''' </summary>
    Public Property Groupable_CustomerProjectName As String Implements ICustomerProjectGroupable.Groupable_CustomerProjectName
      Get
        Return Me._CustomerProjectName
      End Get
      Set(ByVal value As String)
        Me._CustomerProjectName = value
      End Set
    End Property

    Public Property Groupable_CustomerProjectSort As Int32 Implements ICustomerProjectGroupable.Groupable_CustomerProjectSort
      Get
        Return Me._CustomerProjectSortId
      End Get
      Set(ByVal value As Integer)
        Me._CustomerProjectSortId = value
      End Set
    End Property

    Public Property EditorDepartmentColor() As Integer
      Get
        Return Me._EditorDepartmentColor
      End Get
      Set(ByVal value As Integer)
        Me._EditorDepartmentColor = value
      End Set
    End Property

    Public Property EditorDepartmentShortName() As String
      Get
        Return Me._EditorDepartmentShortName
      End Get
      Set(ByVal value As String)
        Me._EditorDepartmentShortName = value
      End Set
    End Property

    Public Property EditorFactoryColor() As Integer
      Get
        Return Me._EditorFactoryColor
      End Get
      Set(ByVal value As Integer)
        Me._EditorFactoryColor = value
      End Set
    End Property

    Public Property EditorFactoryShortName() As String
      Get
        Return Me._EditorFactoryShortName
      End Get
      Set(ByVal value As String)
        Me._EditorFactoryShortName = value
      End Set
    End Property

    Public Property EditorGender() As Boolean
      Get
        Return Me._EditorGender
      End Get
      Set(ByVal value As Boolean)
        Me._EditorGender = value
      End Set
    End Property

    Public Property EditorCategory() As MitarbeiterKategorie
      Get
        Return Me._EditorCategory
      End Get
      Set(ByVal value As MitarbeiterKategorie)
        Me._EditorCategory = value
      End Set
    End Property

    ''' <summary>
    ''' Not assigned in CopyFrom, unlike EditorUID and the other editor display values.
    ''' </summary>
    Public Property EditorId As Integer

      Get
        Return Me._EditorId
      End Get
      Set(ByVal value As Integer)
        Me._EditorId = value
      End Set
    End Property

    ''' <summary>
    ''' Not part of CopyFrom; a copy keeps this instance's observer name.
    ''' </summary>
    Public Property ObserverName() As String
      Get
        Return Me._ObserverName
      End Get
      Set(ByVal value As String)
        Me._ObserverName = value
      End Set
    End Property

    Public Property TeamColor() As Integer
      Get
        Return Me._TeamColor
      End Get
      Set(ByVal value As Integer)
        Me._TeamColor = value
      End Set
    End Property

    Public Property TeamName() As String
      Get
        Return Me._TeamName
      End Get
      Set(ByVal value As String)
        Me._TeamName = value
      End Set
    End Property


    ''' <summary>
    ''' The task-folder grouping keys are stored in the project fields, and Groupable_TaskFolderId
    ''' returns ProjectUID. Folder and project are therefore the same grouping.
    ''' </summary>
    Public Property Groupable_TaskFolderColor As Int32 Implements ITaskFolderGroupable.Groupable_TaskFolderColor

      Get
        Return Me._ProjectColor
      End Get
      Set(ByVal value As Int32)
        Me._ProjectColor = value
      End Set
    End Property

    ''' <summary>
    ''' Stores and returns the array itself, not a copy, so the same array can be shared with
    ''' CopyFrom sources and with callers.
    ''' </summary>
    Public Property Groupable_TaskFolderIcon As Byte() Implements ITaskFolderGroupable.Groupable_TaskFolderIcon
      Get
        Return Me._ProjectIcon
      End Get
      Set(ByVal value As Byte())
        Me._ProjectIcon = value
      End Set
    End Property

    Public Property Groupable_TaskFolderName As String Implements ITaskFolderGroupable.Groupable_TaskFolderName
      Get
        Return Me._ProjectName
      End Get
      Set(ByVal value As String)
        Me._ProjectName = value
      End Set
    End Property

    ''' <summary>
    ''' Kept in its own field. Unlike the project name it is not shared with any folder grouping
    ''' key.
    ''' </summary>
    Public Property ProjectShortName() As String
      Get
        Return Me._ProjectShortName
      End Get
      Set(ByVal value As String)
        Me._ProjectShortName = value
      End Set
    End Property

    ''' <summary>
    ''' Reads and writes _ProjectSortId. CopyFrom does not assign it, so folder order survives a
    ''' copy.
    ''' </summary>
    Public Property Groupable_TaskFolderSort As Int32 Implements ITaskFolderGroupable.Groupable_TaskFolderSort
      Get
        Return Me._ProjectSortId
      End Get
      Set(ByVal value As Int32)
        Me._ProjectSortId = value
      End Set
    End Property

    Public Property RoomReservationName() As String
      Get
        Return Me._RoomReservationName
      End Get
      Set(ByVal value As String)
        Me._RoomReservationName = value
      End Set
    End Property

    Public Property TaskDepartmentColor() As Integer
      Get
        Return Me._TaskDepartmentColor
      End Get
      Set(ByVal value As Integer)
        Me._TaskDepartmentColor = value
      End Set
    End Property

    Public Property TaskDepartmentShortName() As String
      Get
        Return Me._TaskDepartmentShortName
      End Get
      Set(ByVal value As String)
        Me._TaskDepartmentShortName = value
      End Set
    End Property

    ''' <summary>
    ''' Not copied by CopyFrom, while the department color and short name are.
    ''' </summary>
    Public Property TaskDepartmentSortId() As Integer
      Get
        Return Me._TaskDepartmentSortId
      End Get
      Set(ByVal value As Integer)
        Me._TaskDepartmentSortId = value
      End Set
    End Property

    Public Property TaskFactoryColor() As Integer
      Get
        Return Me._TaskFactoryColor
      End Get
      Set(ByVal value As Integer)
        Me._TaskFactoryColor = value
      End Set
    End Property

    Public Property TaskFactoryShortName() As String
      Get
        Return Me._TaskFactoryShortName
      End Get
      Set(ByVal value As String)
        Me._TaskFactoryShortName = value
      End Set
    End Property

    ''' <summary>
    ''' Not copied by CopyFrom, while the factory color and short name are.
    ''' </summary>
    Public Property TaskFactorySortId() As Integer
      Get
        Return Me._TaskFactorySortId
      End Get
      Set(ByVal value As Integer)
        Me._TaskFactorySortId = value
      End Set
    End Property

    Public Property SprintName As String

      Get
        Return Me._SprintName
      End Get
      Set(ByVal value As String)
        Me._SprintName = value
      End Set
    End Property

    Public Property SprintColor As Integer

      Get
        Return Me._SprintColor
      End Get
      Set(ByVal value As Integer)
        Me._SprintColor = value
      End Set
    End Property

    ''' <summary>
    ''' Changed only through this setter; neither SetSprintData nor CopyFrom writes it.
    ''' </summary>
    Public Property SprintState As SprintStatuswerte

      Get
        Return Me._SprintState
      End Get
      Set(ByVal value As SprintStatuswerte)
        Me._SprintState = value
      End Set
    End Property

    Public Property SprintSortId As Integer

      Get
        Return Me._SprintSortId
      End Get
      Set(ByVal value As Integer)
        Me._SprintSortId = value
      End Set
    End Property

    ''' <summary>
    ''' Story and roadmap names are not part of CopyFrom and keep this instance's values after a
    ''' copy.
    ''' </summary>
    Public Property StoryName As String

      Get
        Return Me._StoryName
      End Get
      Set(ByVal value As String)
        Me._StoryName = value
      End Set
    End Property

    Public Property RoadmapName As String

      Get
        Return Me._RoadmapName
      End Get
      Set(ByVal value As String)
        Me._RoadmapName = value
      End Set
    End Property

    ''' <summary>
    ''' Value in hours. PlannedStart and PlannedEnd also write it once both have values, so a value
    ''' set here can be replaced by the next date assignment.
    ''' </summary>
    Public Property PlannedDuration As Double

      Get
        Return Me._PlannedDuration
      End Get
      Set(ByVal value As Double)
        Me._PlannedDuration = value
      End Set
    End Property

    ''' <summary>
    ''' Value in days, recomputed together with PlannedDuration.
    ''' </summary>
    Public Property PlannedDurationDays As Double

      Get
        Return Me._PlannedDurationDays
      End Get
      Set(ByVal value As Double)
        Me._PlannedDurationDays = value
      End Set
    End Property

    ''' <summary>
    ''' Stored as given. Nothing here derives it from PlannedDuration or any rate.
    ''' </summary>
    Public Property PlannedCosts As Double

      Get
        Return Me._PlannedCosts
      End Get
      Set(ByVal value As Double)
        Me._PlannedCosts = value
      End Set
    End Property

    ''' <summary>
    ''' Not assigned in CopyFrom, so a copy keeps this instance's display state.
    ''' </summary>
    Public Property DisplayState As TaskAnzeigeStatus

      Get
        Return Me._DisplayState
      End Get
      Set(ByVal value As TaskAnzeigeStatus)
        Me._DisplayState = value
      End Set
    End Property

    Public Property PlannedEnd As Date?

      Get
        Return Me._plannedEnd
      End Get
      Set(ByVal value As Date?)
        Me._plannedEnd = value
        ' Only a complete pair recomputes the durations. If either date is missing,
        ' PlannedDuration and PlannedDurationDays keep their stored values. Example: start 08:00
        ' and end 16:30 on the same day give 8.5 hours and 0.35 days. An end before the start
        ' gives negative values, and nothing here rejects that.
        If Me._plannedEnd.HasValue AndAlso Me._plannedStart.HasValue Then
          ' Math.Round with two digits rounds midpoints to the even digit. A span of 1.125 hours
          ' is stored as 1.12, not 1.13.
          Me.PlannedDuration = Math.Round((Me._plannedEnd.Value - Me._plannedStart.Value).TotalHours, 2)
          ' TotalDays counts 24-hour days, not working days. A 40-hour span gives 40 / 24 =
          ' 1.666…, stored as 1.67.
          Me.PlannedDurationDays = Math.Round((Me._plannedEnd.Value - Me._plannedStart.Value).TotalDays, 2)
        End If
      End Set
    End Property

    Public Property PlannedStart As Date?

      Get
        Return Me._plannedStart
      End Get
      Set(ByVal value As Date?)
        ' The recomputation runs even when an end was set earlier. With end 17:00 already stored,
        ' setting start 09:00 the same day yields 8 hours and 8 / 24 = 0.333… days, stored as
        ' 0.33.
        Me._plannedStart = value
        ' This is the same recomputation as in PlannedEnd, so the stored durations match the dates
        ' once both are set.
        If Me._plannedEnd.HasValue AndAlso Me._plannedStart.HasValue Then
          ' Writes go through the duration properties rather than the fields, so both paths end in
          ' the same setters.
          Me.PlannedDuration = Math.Round((Me._plannedEnd.Value - Me._plannedStart.Value).TotalHours, 2)
          Me.PlannedDurationDays = Math.Round((Me._plannedEnd.Value - Me._plannedStart.Value).TotalDays, 2)
        End If
      End Set
    End Property

    ''' <summary>
    ''' Not recomputed from StartDate and EndDate; whatever the caller sets is kept.
    ''' </summary>
    Public Property Duration As Double

      Get
        Return Me._Duration
      End Get
      Set(ByVal value As Double)
        Me._Duration = value
      End Set
    End Property

    Public Property DurationDays As Double

      Get
        Return Me._DurationDays
      End Get
      Set(ByVal value As Double)
        Me._DurationDays = value
      End Set
    End Property

    ''' <summary>
    ''' Costs and Price are independent stored values; neither is computed from the other or from
    ''' Duration.
    ''' </summary>
    Public Property Costs As Double

      Get
        Return Me._Costs
      End Get
      Set(ByVal value As Double)
        Me._Costs = value
      End Set
    End Property

    Public Property Price As Double

      Get
        Return Me._Price
      End Get
      Set(ByVal value As Double)
        Me._Price = value
      End Set
    End Property

    Public Property LastCommentDay As Date?

      Get
        Return Me._LastCommentDay
      End Get
      Set(ByVal value As Date?)
        Me._LastCommentDay = value
      End Set
    End Property

    Public Property LastCommentBy As String

      Get
        Return Me._LastCommentBy
      End Get
      Set(ByVal value As String)
        Me._LastCommentBy = value
      End Set
    End Property

    ''' <summary>
    ''' The stored array is returned by reference, so a caller's changes to it show up in this
    ''' instance.
    ''' </summary>
    Public Property LastCommentByFoto As Byte()

      Get
        Return Me._LastCommentByFoto
      End Get
      Set(ByVal value As Byte())
        Me._LastCommentByFoto = value
      End Set
    End Property

    Public Property LastEdit As Date?

      Get
        Return Me._LastEdit
      End Get
      Set(ByVal value As Date?)
        Me._LastEdit = value
      End Set
    End Property

    Public Property LastEditBy As String

      Get
        Return Me._LastEditBy
      End Get
      Set(ByVal value As String)
        Me._LastEditBy = value
      End Set
    End Property

    ''' <summary>
    ''' Returned by reference like the comment photo. Changing the bytes through one holder changes
    ''' them for every holder.
    ''' </summary>
    Public Property LastEditByFoto As Byte()

      Get
        Return Me._LastEditByFoto
      End Get
      Set(ByVal value As Byte())
        Me._LastEditByFoto = value
      End Set
    End Property

    Public Property EventName As String

      Get
        Return Me._EventName
      End Get
      Set(ByVal value As String)
        Me._EventName = value
      End Set
    End Property

    ''' <summary>
    ''' Unrelated to PlannedStart in this class. Setting it does not touch the planned durations or
    ''' the date grouping.
    ''' </summary>
    Public Property StartDate As Date?

      Get
        Return Me._StartDate
      End Get
      Set(ByVal value As Date?)
        Me._StartDate = value
      End Set
    End Property

    Public Property EndDate As Date?

      Get
        Return Me._EndDate
      End Get
      Set(ByVal value As Date?)
        Me._EndDate = value
      End Set
    End Property

    ''' <summary>
    ''' The brackets are needed because Step is a Visual Basic keyword.
    ''' </summary>
    Public Property [Step] As Integer

      Get
        Return Me._Step
      End Get
      Set(ByVal value As Integer)
        Me._Step = value
      End Set
    End Property

    ''' <summary>
    ''' Copied by CopyFrom along with NotificationLevel.
    ''' </summary>
    Public Property Privacy As PrivatStatus

      Get
        Return Me._Privacy
      End Get
      Set(ByVal value As PrivatStatus)
        Me._Privacy = value
      End Set
    End Property

    Public Property NotificationLevel As NotificationLevel

      Get
        Return Me._NotificationLevel
      End Get
      Set(ByVal value As NotificationLevel)
        Me._NotificationLevel = value
      End Set
    End Property

    Public Property HTMLText As String

      Get
        Return Me._HTMLText
      End Get
      Set(ByVal value As String)
        Me._HTMLText = value
      End Set
    End Property


    Public Property NotesCount As Integer

      Get
        Return Me._NotesCount
      End Get
      Set(ByVal value As Integer)
        Me._NotesCount = value
      End Set
    End Property

    Public Property FeedsCount As Integer

      Get
        Return Me._FeedsCount
      End Get
      Set(ByVal value As Integer)
        Me._FeedsCount = value
      End Set
    End Property

    ''' <summary>
    ''' Both list counts are copied by CopyFrom, so totals and completed counts move together on a
    ''' copy.
    ''' </summary>
    Public Property TotalSimpleListItemCount As Integer

      Get
        Return Me._TotalSimpleListItemCount
      End Get
      Set(ByVal value As Integer)
        Me._TotalSimpleListItemCount = value
      End Set
    End Property

    Public Property CompletedSimpleListItemCount As Integer

      Get
        Return Me._CompletedSimpleListItemCount
      End Get
      Set(ByVal value As Integer)
        Me._CompletedSimpleListItemCount = value
      End Set
    End Property

    ''' <summary>
    ''' Returns the full PlannedStart value including its time of day, so two tasks on the same day
    ''' with different start times produce different values.
    ''' </summary>
    Public ReadOnly Property Groupable_Date As Date Implements IDateGroupable.Groupable_Date
      Get
        ' Tasks without a planned start land in the Date.MinValue group, which sorts before every
        ' real date.
        Return If(Me.PlannedStart, Date.MinValue)
      End Get
    End Property

    ''' <summary>
    ''' This value is stored, not derived from the task. CopyFrom leaves it, Groupable_Id and
    ''' Groupable_ParentId unchanged.
    ''' </summary>
    Public Property Groupable_Type As DateGroupingTypes Implements IDateGroupable.Groupable_Type
      Get
        Return Me._Groupable_Type
      End Get
      Set(ByVal value As DateGroupingTypes)
        Me._Groupable_Type = value
      End Set
    End Property

    ''' <summary>
    ''' Stored on its own and not tied to TaskUID, Id or any other inherited identifier.
    ''' </summary>
    Public Property Groupable_Id As Guid? Implements IDateGroupable.Groupable_Id
      Get
        Return Me._Groupable_Id
      End Get
      Set(ByVal value As Guid?)
        Me._Groupable_Id = value
      End Set
    End Property

    ''' <summary>
    ''' Like Groupable_Id, this holds only what a caller assigned, and is unrelated to ParentUID or
    ''' RootUID.
    ''' </summary>
    Public Property Groupable_ParentId As Guid? Implements IDateGroupable.Groupable_ParentId
      Get
        Return Me._Groupable_ParentId
      End Get
      Set(ByVal value As Guid?)
        Me._Groupable_ParentId = value
      End Set
    End Property

    ''' <summary>
    ''' These four are auto-properties, separate from every backing field above. CopyFrom does
    ''' not copy them.
    ''' </summary>
    Public Property Groupable_Name As String Implements Grouping.IGroupable.Groupable_Name

    ''' <summary>
    ''' Separate from the state, type, context and folder sort keys; none of them reads or writes
    ''' it.
    ''' </summary>
    Public Property Groupable_Sort As Integer Implements Grouping.IGroupable.Groupable_Sort

    Public Property Groupable_Color As Integer Implements Grouping.IGroupable.Groupable_Color

    ''' <summary>
    ''' Has no link to StateIcon, TypeIcon or the folder icon; it starts as Nothing until a caller
    ''' sets it.
    ''' </summary>
    Public Property Groupable_Icon As Byte() Implements Grouping.IGroupable.Groupable_Icon

    ''' <summary>
    ''' The state grouping keys are read-only and return the inherited state members. Change them
    ''' through those members.
    ''' </summary>
    Public ReadOnly Property Groupable_StateId() As Guid? Implements IStateGroupable.Groupable_StateId

      Get
        ' Returns the inherited StateUID. CopyFrom copies StateUID, so this key follows the source
        ' after a copy.
        Return Me.StateUID
      End Get
    End Property

    Public ReadOnly Property Groupable_StateName() As String Implements IStateGroupable.Groupable_StateName

      Get
        Return Me.StateName
      End Get
    End Property

    Public ReadOnly Property Groupable_StateSort() As Integer Implements IStateGroupable.Groupable_StateSort

      Get
        ' CopyFrom copies StateColor, StateIcon, StateName and StateUID but not StateSortId, so
        ' this key keeps this instance's sort after a copy.
        Return Me.StateSortId
      End Get
    End Property

    Public ReadOnly Property Groupable_StateColor() As Integer Implements IStateGroupable.Groupable_StateColor

      Get
        Return Me.StateColor
      End Get
    End Property

    Public ReadOnly Property Groupable_StateIcon() As Byte() Implements IStateGroupable.Groupable_StateIcon

      Get
        Return Me.StateIcon
      End Get
    End Property

    ''' <summary>
    ''' The type grouping keys are read-only as well and return the inherited type members.
    ''' </summary>
    Public ReadOnly Property Groupable_TypeId() As Guid? Implements ITypeGroupable.Groupable_TypeId

      Get
        ' Follows the inherited TypeUID, which CopyFrom copies.
        Return Me.TypeUID
      End Get
    End Property

    Public ReadOnly Property Groupable_TypeName() As String Implements ITypeGroupable.Groupable_TypeName

      Get
        Return Me.TypeName
      End Get
    End Property

    Public ReadOnly Property Groupable_TypeSort() As Integer Implements ITypeGroupable.Groupable_TypeSort

      Get
        ' TypeSortId is not assigned in CopyFrom, so like the state sort this key survives a copy
        ' unchanged.
        Return Me.TypeSortId
      End Get
    End Property

    Public ReadOnly Property Groupable_TypeColor() As Integer Implements ITypeGroupable.Groupable_TypeColor

      Get
        Return Me.TypeColor
      End Get
    End Property

    Public ReadOnly Property Groupable_TypeIcon() As Byte() Implements ITypeGroupable.Groupable_TypeIcon

      Get
        Return Me.TypeIcon
      End Get
    End Property

    ''' <summary>
    ''' This comes from the inherited ContextUID, while the other context grouping keys are stored
    ''' in this class.
    ''' </summary>
    Public ReadOnly Property Groupable_TaskContextId() As System.Nullable(Of Guid) Implements Grouping.ITaskContextGroupable.Groupable_TaskContextId

      Get
        ' Follows ContextUID, which CopyFrom copies. The parent id and sort stored here are not
        ' copied, so they can refer to another context afterwards.
        Return Me.ContextUID
      End Get
    End Property

    Public ReadOnly Property Groupable_TaskFolderId() As Guid? Implements Grouping.ITaskFolderGroupable.Groupable_TaskFolderId

      Get
        ' Follows ProjectUID. Folder name, color and icon live in the project fields, so id and
        ' display values come from the same project data.
        Return Me.ProjectUID
      End Get
    End Property

    ''' <summary>
    ''' This is always Nothing, so task folders are grouped here without a parent level.
    ''' </summary>
    Public ReadOnly Property Groupable_TaskFolderParentId() As Guid?
      Get
        Return Nothing
      End Get
    End Property

    Public ReadOnly Property Groupable_CustomerProjectId() As Guid? Implements Grouping.ICustomerProjectGroupable.Groupable_CustomerProjectId

      Get
        ' Follows the inherited CustomerProjectId, which CopyFrom copies together with the stored
        ' name and sort.
        Return Me.CustomerProjectId
      End Get
    End Property

    ''' <summary>
    ''' This is always Guid.Empty, whatever ProjectUID holds.
    ''' </summary>
    Public ReadOnly Property Groupable_TaskFolderNotNullId() As Guid Implements ITaskFolderGroupable.Groupable_TaskFolderNotNullId
      Get
        Return Guid.Empty
      End Get
    End Property

    ''' <summary>
    ''' Only the properties assigned below are taken over. The following keep this instance's
    ''' values:
    ''' </summary>
    Public Overridable Sub CopyFrom(ByVal task As Models.TaskManagement.TaskData)
      ' A Nothing source leaves this instance untouched. The copy also skips the context sort and
      ' parent, project, department and factory sort ids, EditorId, observer, assistant, customer
      ' and contact names, story and roadmap names, attachment count, display state, start and end
      ' dates, and the last comment and last edit values.
      If (task Is Nothing) Then
        Return
      End If
      ' Every value goes through its property setter, so shared fields are filled together and the
      ' planned date setters run their duration recomputation.
      With task
        Me.Color = .Color
        Me.CompletedSimpleListItemCount = .CompletedSimpleListItemCount
        ' These two also fill ContextColor and ContextName, because each pair shares one field.
        Me.Groupable_TaskContextColor = .Groupable_TaskContextColor
        Me.Groupable_TaskContextName = .Groupable_TaskContextName
        Me.ContextShortName = .ContextShortName
        ' Only the context id comes from the source; ParentContextUID and ContextSortId keep this
        ' instance's values.
        Me.ContextUID = .ContextUID
        Me.Costs = .Costs
        Me.CreationDay = .CreationDay
        Me.CreatorCategory = .CreatorCategory
        Me.CreatorGender = .CreatorGender
        Me.CreatorImage = .CreatorImage
        Me.CreatorName = .CreatorName
        Me.CreatorShortName = .CreatorShortName
        Me.CustomerContactPersonId = .CustomerContactPersonId
        Me.CustomerId = .CustomerId
        Me.CustomerProjectId = .CustomerProjectId
        ' Fills CustomerProjectName as well, through the shared field.
        Me.Groupable_CustomerProjectName = .Groupable_CustomerProjectName
        Me.Groupable_CustomerProjectSort = .Groupable_CustomerProjectSort
        Me.Duration = .Duration
        Me.DurationDays = .DurationDays
        Me.Day = .Day
        Me.DepartmentUID = .DepartmentUID
        Me.EditorCategory = .EditorCategory
        Me.EditorDepartmentColor = .EditorDepartmentColor
        Me.EditorDepartmentShortName = .EditorDepartmentShortName
        Me.EditorFactoryColor = .EditorFactoryColor
        Me.EditorFactoryShortName = .EditorFactoryShortName
        Me.EditorGender = .EditorGender
        Me.EditorImage = .EditorImage
        Me.EditorName = .EditorName
        Me.EditorShortName = .EditorShortName
        Me.EditorUID = .EditorUID
        Me.EventName = .EventName
        Me.EventUID = .EventUID
        Me.FactoryUID = .FactoryUID
        Me.FeedsCount = .FeedsCount
        Me.HTMLText = .HTMLText
        Me.Id = .Id
        Me.Marker = .Marker
        Me.Name = .Name
        Me.NotesCount = .NotesCount
        Me.NotificationLevel = .NotificationLevel
        Me.ParentUID = .ParentUID
        Me.PlannedDuration = .PlannedDuration
        Me.PlannedDurationDays = .PlannedDurationDays
        Me.PlannedCosts = .PlannedCosts
        ' When both source dates have values, these two assignments replace the durations copied
        ' just above with values recomputed from the dates. They must therefore stay after the
        ' PlannedDuration and PlannedDurationDays assignments.
        Me.PlannedEnd = .PlannedEnd
        Me.PlannedStart = .PlannedStart
        Me.Price = .Price
        Me.Priority = .Priority
        Me.Privacy = .Privacy
        ' These grouping setters fill the project fields, so ProjectName also takes the source's
        ' value here.
        Me.Groupable_TaskFolderColor = .Groupable_TaskFolderColor
        ' The icon array is assigned by reference, so both instances share the same array
        ' afterwards.
        Me.Groupable_TaskFolderIcon = .Groupable_TaskFolderIcon
        Me.Groupable_TaskFolderName = .Groupable_TaskFolderName
        Me.ProjectShortName = .ProjectShortName
        ' This sets the source of Groupable_TaskFolderId, matching the folder name and color
        ' copied just above.
        Me.ProjectUID = .ProjectUID
        Me.Reminder = .Reminder
        Me.RepeatUID = .RepeatUID
        Me.RoomReservationName = .RoomReservationName
        Me.RoomReservationUID = .RoomReservationUID
        Me.RootUID = .RootUID
        Me.RTFText = .RTFText
        Me.Id = .Id
        ' SprintState and SprintSortId are not part of the copy, so a copied sprint keeps this
        ' instance's state and sort.
        Me.SprintColor = .SprintColor
        Me.SprintName = .SprintName
        ' SprintUID, name and color are copied together here, the same three values SetSprintData
        ' writes.
        Me.SprintUID = .SprintUID
        Me.Stars = .Stars
        ' StateSortId is not assigned with the other state members, so Groupable_StateSort keeps
        ' this instance's value.
        Me.StateColor = .StateColor
        Me.StateIcon = .StateIcon
        Me.StateName = .StateName
        Me.StateUID = .StateUID
        ' After Me and a dot, Step needs no brackets even though it is a keyword.
        Me.Step = .Step
        Me.TaskDepartmentColor = .TaskDepartmentColor
        Me.TaskDepartmentShortName = .TaskDepartmentShortName
        Me.TaskFactoryColor = .TaskFactoryColor
        Me.TaskFactoryShortName = .TaskFactoryShortName
        Me.TaskUID = .TaskUID
        Me.TeamColor = .TeamColor
        Me.TeamName = .TeamName
        Me.TeamUID = .TeamUID
        Me.Text = .Text
        Me.TicketId = .TicketId
        Me.TotalSimpleListItemCount = .TotalSimpleListItemCount
        ' As with the state members, TypeSortId is left out, so Groupable_TypeSort keeps this
        ' instance's value.
        Me.TypeColor = .TypeColor
        Me.TypeIcon = .TypeIcon
        Me.TypeName = .TypeName
        Me.TypeUID = .TypeUID
      End With
    End Sub

    ''' <summary>
    ''' A sprint of Nothing clears SprintUID, uses emptySprintName as the display name and sets
    ''' SprintColor to -1. emptySprintName is Nothing unless the caller passes one. SprintState and
    ''' SprintSortId are not touched in either branch.
    ''' </summary>
    Public Sub SetSprintData(ByVal sprint As Sprint, Optional ByVal emptySprintName As String = Nothing)

      ' Only SprintUID, SprintName and SprintColor are written here, the same three values
      ' CopyFrom copies for a sprint.
      If (sprint Is Nothing) Then
        ' This is an empty Nullable, so HasValue is False.
        Me.SprintUID = New System.Nullable(Of Guid)()
        Me.SprintName = emptySprintName
        ' Callers reading SprintColor after a Nothing sprint see -1, not 0.
        Me.SprintColor = -1
      Else
        ' The sprint's id is wrapped into a Nullable with a value, so HasValue is True for every
        ' non-null sprint.
        Me.SprintUID = New System.Nullable(Of Guid)(sprint.SprintUID)
        Me.SprintName = sprint.Name
        ' Takes the sprint's color as it is, with no check, so a sprint can carry -1 as well.
        Me.SprintColor = sprint.Color
      End If
    End Sub

#Region "IDisposable Support"
    ''' <summary>
    ''' Set by the first Dispose(Boolean) call and never reset, so later calls do nothing.
    ''' </summary>
    Private disposedValue As Boolean ' Dient zur Erkennung redundanter Aufrufe.

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
      ' ClearBase runs at most once, and only if the first call has disposing set to True. The
      ' flag is set on every path, so an earlier call with False prevents ClearBase from ever
      ' running.
      If Not Me.disposedValue Then
        ' This class declares no Finalize, so a call with disposing False comes only from a
        ' derived class calling Dispose(False) directly.
        If disposing Then
          Me.ClearBase()
        End If
      End If
      Me.disposedValue = True
    End Sub

    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose
      ' Ändern Sie diesen Code nicht. Fügen Sie Bereinigungscode oben in der Überladung von Dispose(disposing As Boolean) ein.
      Dispose(True)
    End Sub
#End Region

  End Class

End Namespace
