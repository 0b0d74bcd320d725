' Keeps an in-memory list of new and changed job actions and writes them to the database in one
' save. Pending actions live in two sets until SaveChanges stages them on a fresh context,
' commits, and empties both sets. Reads look at the pending sets first, and fall back to a joined
' query over the task action table and its job, editor, type, customer, project and contact. Each
' public operation opens its own context from the factory and disposes it before returning, so
' every query result is turned into a list or single value inside the Using block.
Imports Models.TaskManagement
Imports Lorvator.DataModels.HumanResources

Namespace TaskManagement

    Partial Public Class JobActionsRepository
        Implements IJobActionsRepository

        ''' <summary>
        ''' Called once per operation, so no context outlives a single method call.
        ''' </summary>
        Private _contextFactory As Func(Of Entities)
        ''' <summary>
        ''' Actions with pending updates; SaveChangedActions only writes those whose ID already
        ''' exists in the database.
        ''' </summary>
        Private _changedActions As HashSet(Of JobAction) = New HashSet(Of JobAction)()
        ''' <summary>
        ''' Actions with pending inserts; an action with an empty JobUID gets a new job row created
        ''' for it when saved.
        ''' </summary>
        Private _newActions As HashSet(Of JobAction) = New HashSet(Of JobAction)()

        '''<summary>
        '''Initializes a new instance of the JobActionsRepository class.
        '''</summary>
        Public Sub New(contextFactory As Func(Of Entities))
            ' Rejected here so that a missing factory fails at construction rather than on the
            ' first read or save.
            If contextFactory Is Nothing Then Throw New ArgumentNullException("contextFactory")
            _contextFactory = contextFactory
        End Sub

        '''<summary>
        '''Marks specified action as new. If action is alreay new/not saved to database it will be not overridden.
        '''</summary>
        Public Sub Add(action As JobAction) Implements IJobActionsRepository.Add
            ' Nothing is ignored, so callers may pass the result of Add(actionData) without
            ' checking it.
            If action IsNot Nothing AndAlso Not _newActions.Contains(action) Then _newActions.Add(action)
        End Sub

        '''<summary>
        '''Marks created action as new.
        '''</summary>
        Public Function Add(actionData As NewActionData) As JobAction Implements IJobActionsRepository.Add
            ' With no data, nothing is tracked and callers get Nothing back.
            If actionData Is Nothing Then Return Nothing
            Dim newAction = GetNewAction(actionData)
            _newActions.Add(newAction)
            Return newAction
        End Function

        Private Function GetNewAction(actionData As NewActionData) As JobAction
            ' The connection is opened by hand so the several lookups below share one open
            ' connection rather than each query opening and closing its own.
            Using context = _contextFactory()
                context.SetAsReadOnly()
                context.Database.Connection.Open()

                Dim task = New JobAction() With {
                .ActionEnd = actionData.ActionEnd,
                .ActionStart = actionData.ActionStart,
                .ActionUID = If(actionData.ActionUID = Guid.Empty, Guid.NewGuid(), actionData.ActionUID),
                .CustomerContactPersonUID = actionData.CustomerContactPersonUID,
                .CustomerProjectUID = actionData.CustomerProjectUID,
                .CustomerUID = actionData.CustomerUID,
                .Deadline = actionData.Deadline,
                .EditorUID = If(actionData.EditorUID, Guid.Empty),
                .JobUID = If(actionData.TaskUID, Guid.Empty),
                .RemindAt = actionData.RemindAt,
                .RemindLevel = actionData.RemindLevel,
                .State = actionData.State,
                .Text = actionData.Text,
                .Title = actionData.Title,
                .TypeUID = actionData.TypeUID
            }

                ' The editor ID is an employment ID; the employee's call name and short name come
                ' from the joined ADR row.
                Dim editor = (From x In context.ADR_BeschäftigungenSet
                              Join y In context.ADRSet On x.MitarbeiterUID Equals y.MitarbeiterUID
                              Where x.BeschäftigungUID = actionData.EditorUID
                              Select y.Rufname, y.Kürzel).FirstOrDefault
                ' When no employment matches, the null-conditional leaves both editor fields
                ' Nothing instead of throwing.
                task.EditorShortname = editor?.Kürzel
                task.EditorName = editor?.Rufname

                ' Type details are looked up only when a type is given; otherwise the type fields
                ' stay unset.
                If actionData.TypeUID IsNot Nothing Then
                    Dim typeData = (From x In context.TypenSet
                                Where x.TypUID = actionData.TypeUID.Value
                                Select x, icon = x.Symbole.SymbolKlein
                                Select type = x, icon).FirstOrDefault
                    task.TypeIcon = typeData?.icon
                    task.TypeName = typeData?.type.Bezeichnung
                    task.TypeShortname = typeData?.type.Kürzel
                End If

                ' With a job, the customer, project and contact names come from that job, while
                ' the UIDs set above still come from actionData. Without a job, each name is
                ' looked up separately from its own UID.
                If actionData.TaskUID IsNot Nothing Then
                    Dim t = (From x In context.TasksSet
                             Where x.TaskUID = actionData.TaskUID.Value
                             Select Title = x.Titel,
                                    CustomerName = x.Kunden.Bezeichnung,
                                    CustomerProjectName = x.Kundenprojekte.Bezeichnung,
                                    CustomerContactName = x.Ansprechpartner.Rufname).FirstOrDefault
                    task.JobName = t?.Title
                    task.CustomerName = t?.CustomerName
                    task.CustomerProjectName = t?.CustomerProjectName
                    task.CustomerContactPersonName = t?.CustomerContactName
                Else
                    ' A missing UID or a row that is not found both give a Nothing name.
                    task.CustomerName = If(actionData.CustomerUID IsNot Nothing, (From x In context.KundenSet Where x.KundeUID = actionData.CustomerUID.Value).FirstOrDefault, Nothing)?.Bezeichnung
                    task.CustomerProjectName = If(actionData.CustomerProjectUID IsNot Nothing, (From x In context.KundenprojekteSet Where x.KundenprojektUID = actionData.CustomerProjectUID.Value).FirstOrDefault, Nothing)?.Bezeichnung
                    task.CustomerContactPersonName = If(actionData.CustomerContactPersonUID IsNot Nothing, (From x In context.AnsprechpartnerSet Where x.AnsprechpartnerUID = actionData.CustomerContactPersonUID.Value).FirstOrDefault, Nothing)?.Rufname
                End If

                Return task
            End Using
        End Function

        '''<summary>
        '''Marks specified action as changed. If action will not be created in database it will be stored in repository
        '''so GetAction method retrieves it by ID. If action is not "new" it will be fetched from database instead
        '''of using repository storage.
        '''</summary>
        Public Sub MarkAsChanged(action As JobAction) Implements IJobActionsRepository.MarkAsChanged
            ' Adding an action that is already in the set changes nothing, so an action may be
            ' marked as changed more than once.
            If action IsNot Nothing AndAlso Not _changedActions.Contains(action) Then _changedActions.Add(action)
        End Sub

        Public Function GetAction(id As Guid) As JobAction Implements IJobActionsRepository.GetAction
            ' Pending actions win over stored ones. An action that is edited but not yet saved is
            ' returned as it is in memory, not as the database holds it.
            Dim action = (From x In _changedActions.Union(_newActions) Where x.ActionUID = id).FirstOrDefault
            If action Is Nothing Then

                Using context = _contextFactory()
                    ' FirstOrDefault runs the query before the context is disposed. An ID that is
                    ' in neither the pending sets nor the database gives Nothing.
                    Return Me.GetActions(context).Where(Function(x) x.ActionUID = id).FirstOrDefault
                End Using
            End If
            Return action
        End Function

        Public Function GetActions(jobId As Guid) As IEnumerable(Of JobAction) Implements IJobActionsRepository.GetActions
            Using context = _contextFactory()
                context.SetAsReadOnly()
                ' This is deferred over the live set and is evaluated inside the query on the next
                ' line.
                Dim changedIds = _changedActions.Select(Function(x) x.ActionUID)
                ' Stored rows that have a changed copy in memory are left out, so the union below
                ' holds the edited version rather than both.
                Dim loadedActions = GetActions(context).Where(Function(x) Not changedIds.Contains(x.ActionUID) AndAlso x.JobUID = jobId).ToList
                ' Only the list and the in-memory sets are used here, so the query can still be
                ' enumerated after the context is disposed. New actions that have no job yet match
                ' only when jobId is Guid.Empty.
                Return From x In _newActions.Union(_changedActions).Where(Function(a) a.JobUID = jobId).Union(loadedActions) Order By x.ActionStart Ascending
            End Using
        End Function

        ''' <summary>
        ''' Drops all pending work without touching the database.
        ''' </summary>
        Public Sub ClearChanges() Implements IJobActionsRepository.ClearChanges
            _changedActions.Clear()
            _newActions.Clear()
        End Sub

        ''' <summary>
        ''' Staging happens first, then the commit, then the sets are emptied. If
        ''' context.SaveChanges throws, ClearChanges is not reached and the pending actions stay for
        ''' another attempt.
        ''' </summary>
        Public Sub SaveChanges() Implements IJobActionsRepository.SaveChanges
            Using context = _contextFactory()
                SaveChanges(context)
                context.SaveChanges()
                Me.ClearChanges()
            End Using
        End Sub

        ''' <summary>
        ''' Updates are staged before inserts, but all of it goes in one commit, which the caller
        ''' must make on this context.
        ''' </summary>
        Public Sub SaveChanges(context As Entities)
            SaveChangedActions(context)
            SaveNewActions(context)
        End Sub

        Public Sub SaveChangedActions(context As Entities)
            ' New actions that are also marked as changed have no row yet, so they are skipped
            ' here and inserted with their current values by SaveNewActions.
            Dim changedIds = _changedActions.Select(Function(y) y.ActionUID)
            Dim result = context.TaskActionsSet.Where(Function(x) changedIds.Contains(x.TaskActionUID)).ToDictionary(Function(x) x.TaskActionUID, Function(x) x)
            Dim dbc As TaskActions = Nothing
            For Each item In _changedActions
                If result.TryGetValue(item.ActionUID, dbc) Then
                    With dbc
                        .BearbeiterUID = item.EditorUID
                        .Bearbeitungsbeginn = item.ActionStart
                        .Bearbeitungsende = item.ActionEnd
                        ' The stored duration is recomputed from start and end on every save, so
                        ' it always matches the new times.
                        .Dauer = Me.GetDuration(item.ActionStart, item.ActionEnd)
                        .Erinnerung = item.RemindAt
                        .Erinnerungstyp = item.RemindLevel
                        .Fälligkeit = item.Deadline
                        .Status = item.State
                        .Text = item.Text
                        .Titel = item.Title
                        .TypeUID = item.TypeUID
                    End With
                End If
            Next
        End Sub

        Public Sub SaveNewActions(context As Entities)
            ' This loop must run before the AddRange below. It sets item.JobUID to the new job's
            ' ID, and the projection reads that value as TaskUID.
            For Each item In _newActions.Where(Function(x) x.JobUID = Guid.Empty)
                Dim job = New Tasks With {
                .AnsprechpartnerUID = item.CustomerContactPersonUID,
                .Art = HumanResourcesEnums.TaskArten.Job,
                .BearbeiterUID = item.EditorUID,
                .Bis = item.ActionEnd,
                .ErinnerungAm = item.RemindAt,
                .ErstellerUID = item.CreatorUID,
                .ErstelltAm = Date.Now,
                .Farbe = -1,
                .Fälligkeit = item.Deadline,
                .KundenprojektUID = item.CustomerProjectUID,
                .KundeUID = item.CustomerUID,
                .NotificationLevel = item.RemindLevel,
                .TaskUID = Guid.NewGuid(),
                .Text = item.Text,
                .RTFText = "{\rtf1\deff0{\fonttbl{\f0 Calibri;}}{\colortbl ;\red0\green0\blue255 ;}{\*\defchp \fs22}{\stylesheet {\ql\fs22 Normal;}{\*\cs1\fs22 Default Paragraph Font;}{\*\cs2\sbasedon1\fs22 Line Number;}{\*\cs3\ul\fs22\cf1 Hyperlink;}{\*\ts4\tsrowd\fs22\ql\tscellpaddfl3\tscellpaddl108\tscellpaddfb3\tscellpaddfr3\tscellpaddr108\tscellpaddft3\tsvertalt\cltxlrtb Normal Table;}{\*\ts5\tsrowd\sbasedon4\fs22\ql\trbrdrt\brdrs\brdrw10\trbrdrl\brdrs\brdrw10\trbrdrb\brdrs\brdrw10\trbrdrr\brdrs\brdrw10\trbrdrh\brdrs\brdrw10\trbrdrv\brdrs\brdrw10\tscellpaddfl3\tscellpaddl108\tscellpaddfr3\tscellpaddr108\tsvertalt\cltxlrtb Table Simple 1;}}{\*\listoverridetable}{\info{\author Import}{\creatim\yr2016\mo12\dy15\hr13\min14}{\version1}}\nouicompat\splytwnine\htmautsp\sectd\pard\plain\ql{\lang1031\langfe1031\fs22\cf0 " & EscapeRtf(item.Text) & "}{\lang1031\langfe1031\fs22\cf0 .}\fs22\par}",
                .Titel = item.Title, .Von = item.ActionStart
                }
                ' Staged only; the job and its action are committed together by the caller's
                ' SaveChanges.
                context.TasksSet.Add(job)
                item.JobUID = job.TaskUID
            Next
            ' AddRange enumerates the projection straight away, so each action row takes the
            ' JobUID values set by the loop above.
            context.TaskActionsSet.AddRange(From x In _newActions
                                            Select New TaskActions With {
                                                .BearbeiterUID = x.EditorUID,
                                                .Bearbeitungsbeginn = x.ActionStart,
                                                .Bearbeitungsende = x.ActionEnd,
                                                .Dauer = Me.GetDuration(x.ActionStart, x.ActionEnd),
                                                .Erinnerung = x.RemindAt,
                                                .Erinnerungstyp = x.RemindLevel,
                                                .Fälligkeit = x.Deadline,
                                                .Status = x.State,
                                                .TaskActionUID = x.ActionUID,
                                                .TaskUID = x.JobUID,
                                                .Text = x.Text,
                                                .Titel = x.Title,
                                                .TypeUID = x.TypeUID
                                            })
        End Sub

        ''' <summary>
        ''' The actions with their job, its customer, project and contact person, their editor and
        ''' their type.
        ''' </summary>
        Private Function GetActions(context As Entities) As IQueryable(Of JobAction)
            ' Every join is a left join through DefaultIfEmpty, so an action with no job, editor
            ' or type still appears, with Nothing in the matching name fields. The result is an
            ' IQueryable, so callers must enumerate it while the context is still alive.
            Return From x In context.TaskActionsSet
                   Group Join j In context.TasksSet On x.TaskUID Equals j.TaskUID Into jobs = Group
                   From job In jobs.DefaultIfEmpty()
                   Group Join e In context.ADR_BeschäftigungenSet On x.BearbeiterUID Equals e.BeschäftigungUID Into editors = Group
                   From editor In editors.DefaultIfEmpty()
                   Group Join t In context.TypenSet On x.TypeUID Equals t.TypUID Into types = Group
                   From type In types.DefaultIfEmpty()
                   Group Join c In context.KundenSet On job.KundeUID Equals c.KundeUID Into customers = Group
                   From customer In customers.DefaultIfEmpty()
                   Group Join p In context.KundenprojekteSet On job.KundenprojektUID Equals p.KundenprojektUID Into projects = Group
                   From project In projects.DefaultIfEmpty()
                   Group Join a In context.AnsprechpartnerSet On job.AnsprechpartnerUID Equals a.AnsprechpartnerUID Into contacts = Group
                   From contact In contacts.DefaultIfEmpty()
                   Select New JobAction With {
                       .ActionUID = x.TaskActionUID, .ActionStart = x.Bearbeitungsbeginn, .ActionEnd = x.Bearbeitungsende, .Deadline = x.Fälligkeit,
                       .State = x.Status, .Text = x.Text, .Title = x.Titel, .RemindAt = x.Erinnerung, .RemindLevel = x.Erinnerungstyp,
                       .JobUID = x.TaskUID, .JobName = job.Titel, .CreatorUID = job.ErstellerUID,
                       .CustomerUID = job.KundeUID, .CustomerName = customer.Bezeichnung,
                       .CustomerProjectUID = job.KundenprojektUID, .CustomerProjectName = project.Bezeichnung,
                       .CustomerContactPersonUID = job.AnsprechpartnerUID, .CustomerContactPersonName = contact.Rufname,
                       .EditorUID = x.BearbeiterUID, .EditorName = editor.ADR.Rufname, .EditorShortname = editor.ADR.Kürzel,
                       .TypeUID = x.TypeUID, .TypeName = type.Bezeichnung, .TypeShortname = type.Kürzel, .TypeIcon = type.Symbole.SymbolKlein}
        End Function

        ''' <summary>
        ''' Nothing becomes an empty string, so the RTF body is still well formed.
        ''' </summary>
        Private Function EscapeRtf(text As String) As String
            If text Is Nothing Then Return String.Empty
            ' Backslashes are escaped first, so the backslashes added for braces are not doubled.
            ' CRLF is replaced before lone CR and LF, so one line break gives one \par. For
            ' example, "a{b}" becomes "a\{b\}".
            Return text.Replace("\", "\\").Replace("{", "\{").Replace("}", "\}").Replace(vbCrLf, "\par ").Replace(vbCr, "\par ").Replace(vbLf, "\par ")
        End Function

        ''' <summary>
        ''' Gives the duration in hours as a decimal. For example, 08:00 to 10:30 gives 2.5. When
        ''' either time is missing it gives 0.
        ''' </summary>
        Private Function GetDuration(startTime As Nullable(Of DateTime), endTime As Nullable(Of DateTime)) As Decimal
            Return If(startTime Is Nothing OrElse endTime Is Nothing, 0, CDec((CDate(endTime) - CDate(startTime)).TotalHours))
        End Function

        Public Function GetTypes() As IEnumerable(Of Models.Common.Type) Implements IJobActionsRepository.GetTypes
            Using context = _contextFactory()
                context.SetAsReadOnly()
                ' Only types that are not cancelled (Storno) and have Typ = 9 are returned. The
                ' icon is read only when a symbol is linked. ToList runs the query before the
                ' context is disposed.
                Return (From type In context.TypenSet
                        Where Not type.Storno AndAlso type.Typ = 9
                        Select type, icon = If(type.SymbolUID Is Nothing, Nothing, type.Symbole.SymbolKlein)
                        Select New Models.Common.Type() With {
                                        .Icon = icon,
                                        .Name = type.Bezeichnung,
                                        .Shortname = type.Kürzel,
                                        .SortId = type.SortId,
                                        .TypeUID = type.TypUID
                                    }).ToList
            End Using
        End Function

    End Class

End Namespace
