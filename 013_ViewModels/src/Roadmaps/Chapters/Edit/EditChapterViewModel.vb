Imports ViewModels.Services
Imports ViewModels.Repositories
Imports ViewModels.Common
Imports ViewModels.Toolbox.Messaging
Imports Models
Imports Models.Roadmaps
Imports Models.Roadmaps.Chapters
Imports Models.Common
Imports Models.Common.Collections
Imports HumanResourcesEnums
Imports Models.Employees
Imports Models.Extensions
Imports Models.Repositories
Imports Models.TaskManagement
Imports ExtensionMethods.StringExtensions

Namespace Roadmaps.Chapters.Edit

    ''' <summary>
    ''' ViewModel for Roadmap->Chapters->Edit|New.
    ''' Behavior is the same for create and update a chapter.
    ''' If a chapter is set with <see cref="OpenChapterAsync"/>, the chapter will be updated in the database at every change.
    ''' </summary>
    Partial Public Class EditChapterViewModel

        Inherits AutoSaveViewModelBase
        Implements INotifyContentChanged


#Region "fields"

        ''' <summary>
        '''  Interface to the data access layer of roadmap chapters <see cref="Chapter"/>
        ''' </summary>
        Private ReadOnly _dataComponents As IChaptersDataComponentSystem

        ''' <summary>
        ''' Provides interaction commands
        ''' </summary>
        Private ReadOnly _commands As CommandComponentSystem

        ''' <summary>
        ''' Backing field for <see cref="States"/>
        ''' </summary>
        Private _states As New List(Of State)

        ''' <summary>
        ''' Backing field for <see cref="Types"/>
        ''' </summary>
        Private _types As New List(Of Type)

        ''' <summary>
        ''' Backing field for <see cref="Chapter"/>
        ''' </summary>
        Private _chapter As Chapter

        ''' <summary>
        ''' See <see cref="INotifyContentChanged"/>.
        ''' Is set only if the edit view is bound to some other element that wishes to update on content changed.
        ''' </summary>
        Private _notifyContentChanged As INotifyContentChanged

#End Region 'fields


#Region "Constructor"

        ''' <summary>
        ''' Creates an instance of this class
        ''' </summary>
        ''' <param name="dataComponents">Interface to the data access layer of roadmap chapters</param>
        ''' <param name="services">Offers several services, for example localization of messages.</param>
        ''' <param name="commands">Offers access to view commands (ShowHandlingDialogCommand)</param>
        Public Sub New(dataComponents As IChaptersDataComponentSystem,
                       Optional services As IServicesFactory = Nothing,
                       Optional commands As CommandComponentSystem = Nothing)
            MyBase.New()
            _dataComponents = ArgumentNull(dataComponents)

            ' Only dataComponents is required. The services and commands may be Nothing, and every
            ' later use goes through ?. or a Can* check.
            ServicesFactory = services
            _commands = commands
            ' The lambda reads ServicesFactory each time a name is requested, so the names follow the current
            ' value. Without services, every name is Nothing.
            _Priorities = New EnumCollection(Of ChapterPriority)(Function(s) ServicesFactory?.GetEnumNamesService()?.
                                                                                   GetName(s))
            _Markers = New EnumCollection(Of ChapterMarker)(Function(s) ServicesFactory?.GetEnumNamesService()?.
                                                                             GetName(s))
        End Sub

#End Region 'Constructor


#Region "Properties for editing (child elements)"

        ''' <summary>
        ''' Backing field for <see cref="Priorities"/>
        ''' </summary>
        Private ReadOnly _Priorities As EnumCollection(Of ChapterPriority)
        Public ReadOnly Property Priorities As EnumCollection(Of ChapterPriority)
            Get
                Return _Priorities
            End Get
        End Property

        ''' <summary>
        ''' Backing field for <see cref="Markers"/>
        ''' </summary>
        Private ReadOnly _Markers As EnumCollection(Of ChapterMarker)
        Public ReadOnly Property Markers As EnumCollection(Of ChapterMarker)
            Get
                Return _Markers
            End Get
        End Property

        Public Property Types As List(Of Type)
            Get
                Return _types
            End Get
            Private Set(value As List(Of Type))
                If Not Equals(_types, value) Then
                    _types = value
                    OnPropertyChanged()
                End If
            End Set
        End Property

        Public Property States As List(Of State)
            Get
                Return _states
            End Get
            Private Set(value As List(Of State))
                If Not Equals(_states, value) Then
                    _states = value
                    OnPropertyChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Implements <see cref="INotifyContentChanged"/>
        ''' </summary>
        Public Sub OnContentChanged() Implements INotifyContentChanged.OnContentChanged
            ' bound on IsSelected property to update content.
            ' That is necessary because the name property is stored in the chapter, not the view model.
            ChapterOnPropertyChanged()
        End Sub

#End Region 'Properties for editing (metadata and child elements)


        ''' <summary>
        ''' The selected <see cref="Chapter"/> to edit or create
        ''' </summary>
        Public Property Chapter As Chapter
            Get
                Return _chapter
            End Get
            Set(value As Chapter)
                ' Reassigning the same chapter raises nothing. OnContentChanged exists to force a
                ' refresh in that case.
                If Not Equals(_chapter, value) Then
                    _chapter = value
                    ChapterOnPropertyChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Triggers <see cref="PropertyChanged"/> on property <see cref="Chapter"/> and all related properties.
        ''' </summary>
        Private Sub ChapterOnPropertyChanged()
            ' Every bound property derived from the chapter must be listed here, or the view keeps
            ' showing the previous chapter's value.
            OnPropertyChanged(NameOf(Chapter))

            OnPropertyChanged(NameOf(HasChapter))
            OnPropertyChanged(NameOf(Name))
            OnPropertyChanged(NameOf(Shortname))
            OnPropertyChanged(NameOf(SortId))
            OnPropertyChanged(NameOf(Color))
            OnPropertyChanged(NameOf(Note))
            OnPropertyChanged(NameOf(Marker))
            OnPropertyChanged(NameOf(Priority))
            OnPropertyChanged(NameOf(PlannedFrom))
            OnPropertyChanged(NameOf(PlannedUntil))
            OnPropertyChanged(NameOf(From))
            OnPropertyChanged(NameOf(Until))
            OnPropertyChanged(NameOf(TypeId))
            OnPropertyChanged(NameOf(StateId))
            OnPropertyChanged(NameOf(ParentName))
            OnPropertyChanged(NameOf(ProjectName))
            OnPropertyChanged(NameOf(GoalName))
            OnPropertyChanged(NameOf(CategoryAndGroupName))

            ' The Can* flags depend on HasChapter, so they are refreshed whenever the chapter is
            ' replaced.
            OnActionsChanged()
        End Sub

        ''' <summary>
        ''' Determines whether <see cref="Chapter"/> is set
        ''' </summary>
        Public ReadOnly Property HasChapter As Boolean
            Get
                Return _chapter IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' The name of the selected <see cref="Chapter"/>
        ''' </summary>
        Public Property Name As String
            Get
                Return _chapter?.Name
            End Get
            Set(value As String)
                If HasChapter AndAlso Not Equals(_chapter.Name, value) Then
                    _chapter.Name = value
                    OnChapterChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' The shortname of the selected <see cref="Chapter"/>
        ''' </summary>
        Public Property Shortname As String
            Get
                Return _chapter?.Shortname
            End Get
            Set(value As String)
                If HasChapter AndAlso Not Equals(_chapter.Shortname, value) Then
                    _chapter.Shortname = value
                    OnChapterChanged()
                End If
            End Set
        End Property


        ''' <summary>
        ''' The custom sorting order of the selected <see cref="Chapter"/>
        ''' </summary>
        Public Property SortId As Integer
            Get
                ' 0 is shown as the sort order when no chapter is set.
                Return If(_chapter?.SortId, 0)
            End Get
            Set(value As Integer)
                If HasChapter AndAlso Not Equals(_chapter.SortId, value) Then
                    _chapter.SortId = value
                    OnChapterChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' The custom color of the selected <see cref="Chapter"/>
        ''' </summary>
        Public Property Color As Integer
            Get
                ' -1 without a chapter is the same fallback that SetCategoryAndGroup uses for
                ' missing colours.
                Return If(_chapter?.Color, -1)
            End Get
            Set(value As Integer)
                If HasChapter AndAlso Not Equals(_chapter.Color, value) Then
                    _chapter.Color = value
                    OnChapterChanged()
                End If
            End Set
        End Property


        ''' <summary>
        ''' A note of the selected <see cref="Chapter"/>
        ''' </summary>
        Public Property Note As String
            Get
                Return _chapter?.Note
            End Get
            Set(value As String)
                If HasChapter AndAlso Not Equals(_chapter?.Note, value) Then
                    _chapter.Note = value
                    OnChapterChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' The plan-datestamp the selected item should have started.
        ''' </summary>
        Public Property PlannedFrom As Date?
            Get
                Return _chapter?.PlannedFrom
            End Get
            Set(value As Date?)
                If HasChapter AndAlso Not Equals(_chapter?.PlannedFrom, value) Then
                    _chapter.PlannedFrom = value
                    OnChapterChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Removes plan-datestamp the selected item should have started.
        ''' </summary>
        Public Sub RemovePlannedFrom()
            ' Assigning Nothing goes through the setter, so removing a date saves like any other
            ' edit.
            PlannedFrom = Nothing
        End Sub

        ''' <summary>
        ''' The plan-datestamp the selected item should have been ended.
        ''' </summary>
        Public Property PlannedUntil As Date?
            Get
                Return _chapter?.PlannedUntil
            End Get
            Set(value As Date?)
                If HasChapter AndAlso Not Equals(_chapter?.PlannedUntil, value) Then
                    _chapter.PlannedUntil = value
                    OnChapterChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Removes plan-datestamp the selected item should have been ended.
        ''' </summary>
        Public Sub RemovePlannedUntil()
            PlannedUntil = Nothing
        End Sub

        ''' <summary>
        ''' The datestamp the selected item was started.
        ''' </summary>
        Public Property From As Date?
            Get
                Return _chapter?.From
            End Get
            Set(value As Date?)
                If HasChapter AndAlso Not Equals(_chapter?.From, value) Then
                    _chapter.From = value
                    OnChapterChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Removes the datestamp the selected item was started.
        ''' </summary>
        Public Sub RemoveFrom()
            From = Nothing
        End Sub

        ''' <summary>
        ''' The datestamp the selected item was ended.
        ''' </summary>
        Public Property Until As Date?
            Get
                Return _chapter?.Until
            End Get
            Set(value As Date?)
                If HasChapter AndAlso Not Equals(_chapter?.Until, value) Then
                    _chapter.Until = value
                    OnChapterChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Removes the datestamp the selected item was ended.
        ''' </summary>
        Public Sub RemoveUntil()
            Until = Nothing
        End Sub


        ''' <summary>
        ''' The <see cref="ChapterMarker"/> of the selected <see cref="Chapter"/>
        ''' </summary>
        Public Property Marker As ChapterMarker
            Get
                ' Without a chapter, the enum default (the member with value 0) is returned.
                Return If(_chapter?.Marker, CType(Nothing, ChapterMarker))
            End Get
            Set(value As ChapterMarker)
                If HasChapter AndAlso Not _chapter.Marker = value Then
                    _chapter.Marker = value
                    OnChapterChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' The <see cref="ChapterPriority"/> of the selected <see cref="Chapter"/>
        ''' </summary>
        Public Property Priority As ChapterPriority
            Get
                ' Without a chapter, the enum default (the member with value 0) is returned.
                Return If(_chapter?.Priority, CType(Nothing, ChapterPriority))
            End Get
            Set(value As ChapterPriority)
                If HasChapter AndAlso Not _chapter.Priority = value Then
                    _chapter.Priority = value
                    OnChapterChanged()
                End If
            End Set
        End Property


        ''' <summary>
        ''' The type-id of the selected <see cref="Chapter"/>.
        ''' </summary>
        ''' <remarks>The type can be changed by exchange the id with <see cref="Types"/></remarks>
        Public Property TypeId As Guid?
            Get
                Return _chapter?.TypeId
            End Get
            Set(value As Guid?)
                ' Equals on Guid? treats two Nothing values as equal, so clearing an already empty
                ' id does not trigger a save.
                If HasChapter AndAlso Not Equals(_chapter.TypeId, value) Then
                    _chapter.TypeId = value
                    OnChapterChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' The state-id of the selected <see cref="Chapter"/>.
        ''' </summary>
        ''' <remarks>The state can be changed by exchange the id with <see cref="States"/></remarks>
        Public Property StateId As Guid?
            Get
                Return _chapter?.StateId
            End Get
            Set(value As Guid?)
                If HasChapter AndAlso Not Equals(_chapter.StateId, value) Then
                    _chapter.StateId = value
                    OnChapterChanged()
                End If
            End Set
        End Property

        ''' <summary>
        ''' The name of the parent chapter of the selected <see cref="Chapter"/>.
        ''' </summary>
        Public ReadOnly Property ParentName As String
            Get
                Return If(_chapter?.ParentName,
                          NotAssignedText)
            End Get
        End Property

        ''' <summary>
        ''' The name of the project belonging to the selected <see cref="Chapter"/>.
        ''' </summary>
        Public ReadOnly Property ProjectName As String
            Get
                ' This uses the project-specific localized text rather than NotAssignedText.
                ' Without services, the result is Nothing.
                Return If(_chapter?.ProjectName,
                          ServicesFactory?.GetLocalizationService()?.NotAssignedTaskProject)
            End Get
        End Property

        ''' <summary>
        ''' The name of the Goal belonging to the selected <see cref="Chapter"/>.
        ''' </summary>
        Public ReadOnly Property GoalName As String
            Get
                Return If(_chapter?.GoalName,
                          NotAssignedText)
            End Get
        End Property

        ''' <summary>
        ''' The name of the Category belonging to the selected <see cref="Chapter"/>.
        ''' </summary>
        Public ReadOnly Property CategoryAndGroupName As String
            Get
                Dim categoryName = If(_chapter?.CategoryName,
                                      NotAssignedText)
                Dim groupName = If(_chapter?.GroupName,
                                   NotAssignedText)
                ' For example, category "Dev" with no group gives "Dev / " followed by
                ' NotAssignedText. With no chapter, both parts are NotAssignedText.
                Return $"{categoryName} / {groupName}"
            End Get
        End Property

        ''' <summary>
        ''' If a chapter is set, the chapter will be updated in the database at every change on a property of the viewmodel that is assigned to a UI property.
        ''' </summary>
        ''' <param name="propertyname">Will be filled automatically when called from the property setter. Defines the name of the property that calls this method.</param>
        Private Sub OnChapterChanged(<Runtime.CompilerServices.CallerMemberName> Optional propertyname As String = Nothing)
            ' Order matters: the chapter is marked in the data layer and HasChanges is set before
            ' OnSaveChanges runs, so an autosave started here includes this edit. The bound
            ' property and the external content listener are notified only after the save is
            ' requested.
            If HasChapter Then
                _dataComponents.Chapters.MarkAsChanged(_chapter)
                HasChanges = True
                ' if the ViewModel is bound to a UI view => autosave...
                ' ... otherwise somebody will call SaveAsync with the button
                OnSaveChanges()
                OnPropertyChanged(propertyname)
                _notifyContentChanged?.OnContentChanged()
            Else
                ' This branch is reached only when there is no chapter, so the assertion always
                ' fails in debug builds. In release builds the change is dropped without saving.
                Debug.Assert(_chapter IsNot Nothing)
            End If
        End Sub

        ''' <summary>
        ''' Creates a new <see cref="Chapter"/> model <see cref="Chapter"/> with default properties
        ''' </summary>
        ''' <param name="preset"></param>
        Private Function GetNewChapter(preset As CreateChapterPreset) As Chapter
            Dim metaData = GetDefaultChapterMetaData()
            Dim creator = GetUserEmploymentData()
            ' Inside this object initializer, .Name reads the value assigned just above it. Name
            ' must therefore stay before Shortname, and Shortname is Nothing-based when no
            ' localization service exists.
            Dim chapter As New Chapter With {
                                        .CreatorId = If(creator?.EmploymentUID, Guid.Empty),
                                        .CreatorName = creator?.EmployeeName,
                                        .CreatedAt = Date.Now,
                                        .GoalId = preset?.GoalId,
                                        .GoalName = preset?.GoalName,
                                        .Id = Guid.NewGuid(),
                                        .Name = ServicesFactory?.GetLocalizationService()?.NewChapter,
                                        .Shortname = .Name.TruncateToShortname(3),
                                        .TypeId = metaData.Item2?.TypeUID,
                                        .StateId = metaData.Item1?.StateUID,
                                        .ParentId = preset?.ParentId,
                                        .ParentName = preset?.ParentName
                                    }
            Return chapter
        End Function

        ''' <summary>
        ''' Get meta data for a new <see cref="Chapter"/>
        ''' </summary>
        Private Function GetDefaultChapterMetaData() As _
            (DefaultState As State, DefaultType As Type)
            ' The element order (State, Type) is relied on by Item1/Item2 in GetNewChapter.
            Return (_dataComponents.States.GetDefaultState(StatuswerteTypen.Chapters),
                    _dataComponents.Types.GetDefaultType(TypTypen.Chapters))
        End Function

        Private Function GetMetaData() As _
            MetaData
            Return New MetaData(GetStates(),
                                GetTypes())
        End Function

        Private Function GetTypes() As List(Of Type)
            Return _dataComponents.Types.GetTypes(
                                                    TypTypen.Chapters,
                                                    False,
                                                    Nothing) _
                                      .OrderBy(Function(s) s.SortId) _
                                      .ToList()
        End Function

        Private Function GetStates() As List(Of State)
            Return _dataComponents.States.GetStates(
                                                    StatuswerteTypen.Chapters,
                                                    False) _
                                      .OrderBy(Function(s) s.SortId) _
                                      .ToList()
        End Function

#Region "MetaData"

        Private Class MetaData

            Public Sub New(states As List(Of State),
                             types As List(Of Type))
                ' Nothing lists become empty lists, so SetMetaData never publishes Nothing to the
                ' bound Types and States.
                Me.States = If(states, New List(Of State))
                Me.Types = If(types, New List(Of Type))
            End Sub

            Public Property States As List(Of State)
            Public Property Types As List(Of Type)

        End Class

#End Region 'MetaData


        ''' <summary>
        ''' Sets metadata
        ''' </summary>
        Private Sub SetMetaData(metaData As MetaData)
            ' Each load produces new list instances, so the private setters always raise change
            ' notifications here.
            Types = metaData.Types
            States = metaData.States
        End Sub

        Private Sub OnActionsChanged()
            OnPropertyChanged(NameOf(CanSetGoal))
            OnPropertyChanged(NameOf(CanSetParent))
            OnPropertyChanged(NameOf(CanSetCategoryAndGroup))
            OnPropertyChanged(NameOf(CanSetProject))
        End Sub

#Region "Set and remove goal id of the selected chapter"

        ''' <summary> 
        ''' Determines whether <see cref="SetGoal"/> is executable.
        ''' </summary>
        Public ReadOnly Property CanSetGoal As Boolean
            Get
                If Not HasChapter Then Return False

                ' Both a chapter and a command provider that supplies the command are required.
                ' Without commands this is always False.
                Return _commands?.GetSelectGoalCommand() IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Sets the <see cref="Chapter.GoalId"/> of <see cref="Chapter"/> with the selected <see cref="Goals.Goal"/> by the user. Does nothing if the user canceled .
        ''' </summary>
        Public Sub SetGoal()
            If Not CanSetGoal Then Return

            ' The command is fetched again here, after CanSetGoal has already confirmed it exists.
            Dim selectedGoal = _commands.GetSelectGoalCommand().SelectGoal()

            If selectedGoal IsNot Nothing Then ' otherwise aborted by user
                _chapter.GoalId = selectedGoal.Id
                _chapter.GoalName = selectedGoal.Name
                ' The name is passed explicitly because CallerMemberName would otherwise supply
                ' "SetGoal". GoalName is the bound property, while GoalId has no view model
                ' property.
                OnChapterChanged(NameOf(GoalName))
            End If
        End Sub

        ''' <summary>
        ''' Removes the <see cref="Chapter.GoalId"/> from <see cref="Chapter"/>.
        ''' </summary>
        Public Sub RemoveGoal()
            If Not HasChapter Then Return

            _chapter.GoalId = Nothing
            _chapter.GoalName = Nothing
            OnChapterChanged(NameOf(GoalName))
        End Sub

#End Region ' Set and remove goal id of the selected <see cref="Chapter"/>

#Region "Set and remove parent id of the selected chapter"

        ''' <summary> 
        ''' Determines whether <see cref="SetParent"/> is executable.
        ''' </summary>
        Public ReadOnly Property CanSetParent As Boolean
            Get
                If Not HasChapter Then Return False

                Return _commands?.GetSelectChapterCommand() IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Sets the <see cref="Chapter.ParentId"/> of <see cref="Chapter"/> with the selected <see cref="Chapter"/> by the user. Does nothing if the user canceled .
        ''' </summary>
        Public Sub SetParent()

            If Not CanSetParent Then Return

            Dim selectedParent As Chapter =
                    _commands.GetSelectChapterCommand() _
                             .SelectChapter()

            If selectedParent IsNot Nothing Then ' otherwise aborted by user
                _chapter.ParentId = selectedParent.Id
                _chapter.ParentName = selectedParent.Name
                ' ParentName is the bound property, and ParentId is changed only on the model.
                OnChapterChanged(NameOf(ParentName))
            End If
        End Sub

        ''' <summary>
        ''' Removes the <see cref="Chapter.ParentId"/> from <see cref="Chapter"/>.
        ''' </summary>
        Public Sub RemoveParent()
            If Not HasChapter Then Return

            _chapter.ParentId = Nothing
            _chapter.ParentName = Nothing
            OnChapterChanged(NameOf(ParentName))
        End Sub

#End Region ' Set and remove parent id of the selected <see cref="Chapter"/>

#Region "Set and remove category and group id of the selected chapter"

        ''' <summary> 
        ''' Determines whether <see cref="SetCategoryAndGroup"/> is executable.
        ''' </summary>
        Public ReadOnly Property CanSetCategoryAndGroup As Boolean
            Get
                If Not HasChapter Then Return False

                Return _commands?.GetSelectCategoryAndGroupCommand() IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Sets the <see cref="Chapter.CategoryId"/> and <see cref="Chapter.GroupId"/> of <see cref="Chapter"/> with
        ''' the selected <see cref="Category"/> and <see cref="Group"/> by the user.
        ''' Does nothing if the user canceled .
        ''' </summary>
        Public Sub SetCategoryAndGroup()

            If Not CanSetCategoryAndGroup Then Return

            Dim selectedCatGrp =
                    _commands.GetSelectCategoryAndGroupCommand() _
                             .GetCategoryAndGroup(KategorieTypen.Chapters,
                                                  GruppeTypen.Chapters,
                                                  False,
                                                  False)

            ' Either part of the selection may be Nothing independently, which clears that part's
            ' id and name and sets its colour to -1.
            If selectedCatGrp IsNot Nothing Then
                _chapter.CategoryColor = If(selectedCatGrp.Item1?.Color, -1)
                _chapter.CategoryId = selectedCatGrp.Item1?.CategoryUID
                _chapter.CategoryName = selectedCatGrp.Item1?.Name
                _chapter.GroupColor = If(selectedCatGrp.Item2?.Color, -1)
                _chapter.GroupId = selectedCatGrp.Item2?.GroupUID
                _chapter.GroupName = selectedCatGrp.Item2?.Name
                OnChapterChanged(NameOf(CategoryAndGroupName))
            End If
        End Sub

#End Region ' Set and remove category and group id of the selected <see cref="Chapter"/>

#Region "Set and remove project id of the selected chapter"

        ''' <summary> 
        ''' Determines whether <see cref="SetProject"/> is executable.
        ''' </summary>
        Public ReadOnly Property CanSetProject As Boolean
            Get
                If Not HasChapter Then Return False

                Return _commands?.GetSelectProjectCommand() IsNot Nothing
            End Get
        End Property

        ''' <summary>
        '''  Sets the <see cref="Chapter.ProjectId"/> of <see cref="Chapter"/> with the selected <see cref="TaskFolder"/> by the user. Does nothing if the user canceled .
        ''' </summary>
        Public Sub SetProject()

            If Not CanSetProject Then Return
            ' Without an employment id, SetProject returns silently and no selection dialog is
            ' shown.
            If Not GetUserEmploymentId().HasValue Then Return

            Dim selectedProjekt =
                    _commands.GetSelectProjectCommand() _
                             .SelectProject(
                                GetUserEmploymentId().Value)

            If selectedProjekt IsNot Nothing Then
                _chapter.ProjectId = selectedProjekt.ProjectUID
                _chapter.ProjectName = selectedProjekt.Name
                ' ProjectName is the bound property, and ProjectId is changed only on the model.
                OnChapterChanged(NameOf(ProjectName))
            End If
        End Sub

        ''' <summary>
        ''' Removes the <see cref="Chapter.ProjectId"/> from <see cref="Chapter"/>.
        ''' </summary>
        Public Sub RemoveProject()
            If Not HasChapter Then Return

            _chapter.ProjectId = Nothing
            _chapter.ProjectName = Nothing
            OnChapterChanged(NameOf(ProjectName))
        End Sub

#End Region ' Set and remove project id of the selected <see cref="Chapter"/>

#Region "Create chapter"

        ''' <summary>
        ''' Creates a new Chapter by the user and loads metadata asynchronously.
        ''' Data is loaded in a task, Chapter and metadata are fetched from the database under this.Chapter.
        ''' </summary>
        ''' <param name="preset">Properties for the new chapter. Optional. 
        ''' Unset fields will be replaced with viewmodel defaults.</param>
        Public Async Function CreateChapterAsync(Optional preset As CreateChapterPreset = Nothing) As Task
            Try
                BusyOperations += 1
                ' The default chapter and the lookup lists are built on a worker thread.
                ' BusyOperations has already been raised, and the Finally block lowers it again on
                ' every path, including exceptions.
                Dim dataTask = Task.Factory.StartNew(
                                                     Function() As Tuple(Of Chapter, MetaData)
                                                         Return Tuple.Create(
                                                                             GetNewChapter(preset),
                                                                             GetMetaData()
                                                                            )
                                                     End Function)
                Dim data = Await dataTask
                ' The chapter is added to the data layer after the Await, on the continuation
                ' context, and before the first save is requested.
                _dataComponents.Chapters.Add(data.Item1)
                ' Metadata is published before Chapter so that the bound lists already hold the
                ' entries that TypeId and StateId refer to when those notifications arrive.
                SetMetaData(data.Item2)
                ' Setting Chapter only raises property notifications; it never calls
                ' OnChapterChanged. The new chapter is therefore flagged and saved explicitly
                ' below, even though no field was edited.
                Me.Chapter = data.Item1
                HasChanges = True
                OnSaveChanges()

            Catch ex As Exception
                HandleException(ex,
                                Function(s) s.ErrorCreatingChapter)

            Finally
                BusyOperations -= 1
            End Try
        End Function

#End Region 'Create chapter


#Region "Open chapter"

        ''' <summary>
        ''' Selects an existing Chapter and loads metadata asynchronously.
        ''' </summary>
        ''' <param name="chapter">The selected Chapter</param>
        ''' <param name="notifyContentChanged">Is notified when the content of the chapter changes. Optional.</param>
        Public Async Function SelectedChapterChangedAsync(chapter As Chapter,
                                                          Optional notifyContentChanged As INotifyContentChanged = Nothing) As Task
            Await OpenChapterAsync(chapter)

            ' The listener is replaced only after loading finishes, even when the chapter is
            ' Nothing. Property notifications raised while opening do not reach it.
            _notifyContentChanged = notifyContentChanged
        End Function


        ''' <summary>
        ''' Opens an existing Chapter and loads metadata asynchronously.
        ''' Data is loaded in a task, Chapter and metadata are fetched from the database under this.Chapter.
        ''' </summary>
        ''' <param name="chapterId">UID of the selected Chapter</param>
        Public Async Function OpenChapterAsync(chapterId As Guid) As Task
            Try
                BusyOperations += 1
                Dim dataTask = Task.Factory.StartNew(
                                                     Function() As Tuple(Of Chapter, MetaData)
                                                         Return Tuple.Create(
                                                               _dataComponents.Chapters.GetChapter(chapterId),
                                                               GetMetaData()
                                                             )
                                                     End Function)
                Dim data = Await dataTask
                SetMetaData(data.Item2)
                ' GetChapter may yield Nothing, which leaves HasChapter False and disables every
                ' Can* action. Opening never marks the chapter as changed, so nothing is saved
                ' until an edit is made.
                Me.Chapter = data.Item1

            Catch ex As Exception
                ' Failures while opening report the same ErrorCreatingChapter message as creation.
                HandleException(ex,
                                Function(s) s.ErrorCreatingChapter)

            Finally
                BusyOperations -= 1
            End Try
        End Function

        ''' <summary>
        ''' Loads metadata for <paramref name="chapter"/>
        ''' </summary>
        ''' <param name="chapter">Selected chapter</param>
        ''' <remarks>Data is loaded in a task, metadata are fetched from the database under this.Chapter</remarks>
        Public Async Function OpenChapterAsync(chapter As Chapter) As Task
            Try
                BusyOperations += 1
                ' A Return inside Try still runs Finally, so BusyOperations stays balanced. A
                ' Nothing chapter keeps the previously shown chapter.
                If chapter Is Nothing Then Return
                Dim dataTask = Task.Factory.StartNew(
                                                     Function() As Tuple(Of Chapter, MetaData)
                                                         Return Tuple.Create(
                                                                                chapter,
                                                                                GetMetaData())
                                                     End Function)
                Dim data = Await dataTask
                SetMetaData(data.Item2)
                Me.Chapter = data.Item1

            Catch ex As Exception
                HandleException(ex,
                                Function(s) s.ErrorCreatingChapter)

            Finally
                BusyOperations -= 1
            End Try
        End Function


#End Region 'Open Chapter


        ''' <summary>
        ''' Saves the changes to the database.
        ''' </summary>
        Public Async Function SaveAsync() As Task
            Try
                BusyOperations += 1
                ' SaveChanges runs on a worker thread, so the caller is not blocked while the
                ' database write happens.
                Await Task.Factory.StartNew(Sub() _dataComponents.SaveChanges())
                ' HasChanges is cleared only after SaveChanges succeeds. On an exception it stays
                ' True and the error is reported.
                HasChanges = False

            Catch ex As Exception
                HandleException(ex, Function(s) s.ErrorSavingData)

            Finally
                BusyOperations -= 1
            End Try
        End Function

    End Class

End Namespace
