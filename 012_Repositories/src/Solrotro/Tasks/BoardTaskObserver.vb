' Watches the SQL Tasks table through SqlTableDependency and turns row changes into ItemChanged
' events that carry BoardTask objects. The constructor stores a context factory, a loader delegate
' and a compiled filter, then starts the dependency using the connection string read from a
' short-lived context. Each change notification opens its own read-only context, decides between
' Add, Update or Remove, and raises ItemChanged at most once. Dispose detaches the handlers and
' stops the dependency, and it clears the fields those handlers read.
Imports Models.TELDARA
Imports Models.TaskManagement
Imports Lorvator.DataModels.HumanResources
Imports System.Linq.Expressions
Imports HumanResourcesEnums
Imports TableDependency.SqlClient.Base.Enums
Imports Models.Solrotro.Tasks
Imports TableDependency.SqlClient
Imports TableDependency.SqlClient.SqlMapping

Namespace Solrotro.Tasks
Public Class BoardTaskObserver
    Implements IObserver(Of BoardTask)

    ''' <summary>
    ''' Gibt eine Eine Funktion, die aus dem Datenbankkontext das Entity heraussucht
    ''' </summary>
    Public Delegate Function GetBoardTask(context As Entities, taskID As Guid) As BoardTask

    ''' <summary>
    ''' Called once in InitializeDependency to get the connection string and once per change
    ''' notification. Each context it returns is disposed by the caller's Using block.
    ''' </summary>
    Private _contextFactory As Func(Of Entities)
    ''' <summary>
    ''' Loads the full BoardTask for a TaskUID inside the given context. It is used for inserts that
    ''' pass the filter and for updates whose task is not hidden.
    ''' </summary>
    Private _getBoardTask As GetBoardTask
    ''' <summary>
    ''' Compiled at construction, so it runs in memory against an already loaded Tasks entity and is
    ''' not sent to the database. Only inserts are checked against it; updates bypass it.
    ''' </summary>
    Private _taskFilter As Func(Of Lorvator.DataModels.HumanResources.Tasks, Boolean)

    Private _itemsToObserve As IEnumerable(Of BoardTask)
    Private _dependency As SqlTableDependency(Of BoardTask)

    ''' <summary>
    ''' Der Konstruktor erhält eine Function, die eine Instanz des DB-Kontextes bedeutet,
    ''' eine Funktion, die den BoardTask ermittelt, und ein Lambda, welches als Filter dient
    ''' </summary>
    ''' <param name="contextFactory"></param>
    ''' <param name="getBoardTask"></param>
    ''' <param name="getTaskFilter"></param>
    Public Sub New(contextFactory As Func(Of Entities), getBoardTask As GetBoardTask, getTaskFilter As Expression(Of Func(Of Lorvator.DataModels.HumanResources.Tasks, Boolean)))
        _contextFactory = contextFactory
        _getBoardTask = getBoardTask
        ' Compiling once here avoids rebuilding the delegate for every notification.
        _taskFilter = getTaskFilter.Compile()
        ' Must stay last: InitializeDependency calls _contextFactory, and once Start returns,
        ' notifications can use _getBoardTask and _taskFilter.
        InitializeDependency()
    End Sub

    ''' <summary>
    ''' Legt die Elemente, die während der Beobachtung abgegfragt werden sollen, fest
    ''' </summary>
    ''' <param name="items"></param>
    Public Sub SetItemsToObserve(items As IEnumerable(Of BoardTask)) Implements IObserver(Of BoardTask).SetItemsToObserve
        _itemsToObserve = items
    End Sub

    ''' <summary>
    ''' Used to setup the Table Dependency Framework
    ''' </summary>
    Private Sub InitializeDependency()
        Dim connectionString As String
        ' This context exists only to read its connection string. It is disposed before the
        ' dependency uses that string.
        Using ctx As Entities = _contextFactory()
            connectionString = ctx.Database.Connection.ConnectionString
        End Using
        ' Watches table "Tasks" in schema "task". Column values reach BoardTask properties through
        ' the mapper below.
        _dependency = New SqlTableDependency(Of BoardTask)(connectionString, "Tasks", "task", GetMapper())
        AddHandler _dependency.OnChanged, AddressOf HandleDependencyOnChanged
        AddHandler _dependency.OnError, AddressOf HandleDependencyOnError
        ' The two arguments are the library's timeout and watchdog timeout, in seconds.
        _dependency.Start(120, 180)
    End Sub

    ''' <summary>
    ''' Mapped die Eigenschaften des Models auf die Spalten der SQL-Tabelle
    ''' </summary>
    ''' <returns></returns>
    Private Function GetMapper() As ModelToTableMapper(Of BoardTask)
        Dim _mapper = New ModelToTableMapper(Of BoardTask)
        ' The throwaway Tasks instance exists only so that NameOf(.X) yields column names checked
        ' by the compiler. Each Tasks property name is taken to equal its table column name.
        With New Lorvator.DataModels.HumanResources.Tasks
            _mapper.AddMapping(Function(s) s.TaskUID, NameOf(.TaskUID))
            ' Property and column names can differ; for example, ParentUID is filled from column
            ' ParentTaskUID. Renaming a Tasks property changes the mapped column.
            _mapper.AddMapping(Function(s) s.ParentUID, NameOf(.ParentTaskUID))
            _mapper.AddMapping(Function(s) s.RootUID, NameOf(.StammTaskUID))
            _mapper.AddMapping(Function(s) s.EditorUID, NameOf(.BearbeiterUID))
            _mapper.AddMapping(Function(s) s.StateUID, NameOf(.StatusUID))
            _mapper.AddMapping(Function(s) s.TypeUID, NameOf(.TypUID))
            _mapper.AddMapping(Function(s) s.FactoryUID, NameOf(.BetriebUID))
            _mapper.AddMapping(Function(s) s.DepartmentUID, NameOf(.AbteilungUID))
            _mapper.AddMapping(Function(s) s.AssistentUID, NameOf(.AssistentUID))
            _mapper.AddMapping(Function(s) s.ContextUID, NameOf(.KontextUID))
            _mapper.AddMapping(Function(s) s.CreatorUID, NameOf(.ErstellerUID))
            _mapper.AddMapping(Function(s) s.CustomerId, NameOf(.KundeUID))
            _mapper.AddMapping(Function(s) s.CustomerContactPersonId, NameOf(.AnsprechpartnerUID))
            _mapper.AddMapping(Function(s) s.CustomerProjectId, NameOf(.KundenprojektUID))
            _mapper.AddMapping(Function(s) s.ObserverUID, NameOf(.BeobachterUID))
            _mapper.AddMapping(Function(s) s.TeamUID, NameOf(.BearbeiterTeamUID))
            _mapper.AddMapping(Function(s) s.ProjectUID, NameOf(.ProjektUID))
            _mapper.AddMapping(Function(s) s.RoomReservationUID, NameOf(.RaumreservierungUID))
            _mapper.AddMapping(Function(s) s.SprintUID, NameOf(.SprintUID))
            _mapper.AddMapping(Function(s) s.EventUID, NameOf(.EventUID))
            _mapper.AddMapping(Function(s) s.RepeatUID, NameOf(.RepeatUID))
            _mapper.AddMapping(Function(s) s.StoryId, NameOf(.MappeUID))
            _mapper.AddMapping(Function(s) s.ChapterId, NameOf(.EpicUID))
            _mapper.AddMapping(Function(s) s.GoalId, NameOf(.GoalUID))
            _mapper.AddMapping(Function(s) s.RoadmapId, NameOf(.RoadmapUID))
            _mapper.AddMapping(Function(s) s.Name, NameOf(.Titel))
            _mapper.AddMapping(Function(s) s.Kind, NameOf(.Art))
            _mapper.AddMapping(Function(s) s.Priority, NameOf(.Prio))
            _mapper.AddMapping(Function(s) s.Marker, NameOf(.Markierung))
            _mapper.AddMapping(Function(s) s.Id, NameOf(.Id))
            _mapper.AddMapping(Function(s) s.IdPrefix, NameOf(.IdPrefix))
            _mapper.AddMapping(Function(s) s.Color, NameOf(.Farbe))
            _mapper.AddMapping(Function(s) s.ShowInMyDay, NameOf(.InMyDayAnzeigen))
            _mapper.AddMapping(Function(s) s.Stars, NameOf(.Stars))
            _mapper.AddMapping(Function(s) s.VisibilityState, NameOf(.Anzeigestatus))
        End With
        Return _mapper
    End Function

    ''' <summary>
    ''' Reagiert auf die Veränderung eines Eintrags
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub HandleDependencyOnChanged(sender As Object, e As TableDependency.SqlClient.Base.EventArgs.RecordChangedEventArgs(Of BoardTask))
        ' Deletes, None and notifications without an entity are dropped, so removed rows raise no
        ' event. Hiding a task is reported through the Update branch instead.
        If (e.ChangeType <> TableDependency.SqlClient.Base.Enums.ChangeType.None AndAlso e.ChangeType <> TableDependency.SqlClient.Base.Enums.ChangeType.Delete AndAlso Not e.Entity Is Nothing) Then
            Using context As Entities = _contextFactory()
                context.SetAsReadOnly()
                ' When the connection is opened explicitly, the queries below reuse it instead of
                ' opening and closing it per query. It closes when the context is disposed.
                context.Database.Connection.Open()
                ' Stays Nothing when an insert fails the filter or its row can no longer be found.
                ' In those cases no event is raised.
                Dim args As ItemChangedEventArgs(Of BoardTask) = Nothing
                Select Case e.ChangeType
                    Case TableDependency.SqlClient.Base.Enums.ChangeType.Insert
                        ' Reloads the row because the filter takes a Tasks entity, not the
                        ' BoardTask mapped from the notification. If the row is already gone,
                        ' newEntity is Nothing and nothing is raised.
                        Dim newEntity = context.TasksSet.FirstOrDefault(Function(s) s.TaskUID = e.Entity.TaskUID)
                        If newEntity IsNot Nothing AndAlso _taskFilter.Invoke(newEntity) Then
                            Dim i = _getBoardTask.Invoke(context, e.Entity.TaskUID)
                            args = New ItemChangedEventArgs(Of BoardTask)(Models.TELDARA.ChangeType.Add, i, True)
                        End If
                    Case TableDependency.SqlClient.Base.Enums.ChangeType.Update
                        ' Decided from the notification's own values, without a database lookup.
                        ' For example, an update that sets VisibilityState to Ausgeblendet becomes
                        ' Remove, carrying e.Entity as mapped from the table. Any other update
                        ' reloads the task through _getBoardTask.
                        If e.Entity.VisibilityState = TaskAnzeigeStatus.Ausgeblendet Then
                            args = New ItemChangedEventArgs(Of BoardTask)(Models.TELDARA.ChangeType.Remove, e.Entity, True)
                        Else
                            ' The args are built even if the loader returns Nothing, so
                            ' subscribers may receive an Update with no item.
                            Dim i = _getBoardTask.Invoke(context, e.Entity.TaskUID)
                            args = New ItemChangedEventArgs(Of BoardTask)(Models.TELDARA.ChangeType.Update, i, True)
                        End If
                End Select
                If Not args Is Nothing Then
                    ' Raised synchronously inside the Using block, so subscribers run while this
                    ' context is still open. The item they get was loaded from that context.
                    RaiseEvent ItemChanged(Me, args)
                End If
            End Using
        End If
    End Sub

    Private Sub HandleDependencyOnError(sender As Object, e As TableDependency.SqlClient.Base.EventArgs.ErrorEventArgs)
        ' Errors only go to an attached debugger's log. Nothing is rethrown, and subscribers are
        ' not told.
        Debugger.Log(0, Debugger.DefaultCategory, $"SQLTableDependencyError: TypeOf({NameOf(BoardTaskObserver)}) Message: {e.Message}")
    End Sub

    Public Event ItemChanged(sender As Object, e As ItemChangedEventArgs(Of BoardTask)) Implements IObserver(Of BoardTask).ItemChanged


#Region "IDisposable Support"
    ''' <summary>
    ''' Makes a second Dispose call do nothing, so the dependency is stopped and disposed at most
    ''' once.
    ''' </summary>
    Private disposedValue As Boolean ' Dient zur Erkennung redundanter Aufrufe.

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' The handlers are detached before Stop and Dispose, so no callback runs against
                ' this object while the dependency shuts down.
                RemoveHandler _dependency.OnChanged, AddressOf HandleDependencyOnChanged
                RemoveHandler _dependency.OnError, AddressOf HandleDependencyOnError
                _dependency.Stop()
                _dependency.Dispose()
            End If

            ' These fields are cleared whether or not disposing is True. A late notification would
            ' then find no loader or filter.
            _getBoardTask = Nothing
            _taskFilter = Nothing
            _dependency = Nothing
            Me.disposedValue = True
        End If
    End Sub

    ' VB fügt diesen Code hinzu, um das Dispose-Muster richtig zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie oben in Dispose(disposing As Boolean) Bereinigungscode ein.
        Dispose(True)
        ' Tells the runtime not to finalize this instance, since cleanup has already run through
        ' Dispose(True).
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
End Namespace
