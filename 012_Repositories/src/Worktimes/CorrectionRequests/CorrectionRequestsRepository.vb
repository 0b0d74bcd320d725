Imports System.Data.Entity
Imports HumanResourcesEnums
Imports Lorvator.DataModels.HumanResources
Imports Models.Worktimes.CorrectionRequests

Namespace Worktimes.CorrectionRequests
    ''' <summary>
    ''' Correction requests are time rows whose Einsatztyp is the request's type; the time they
    ''' correct is their parent. Edits are kept until SaveChanges stages them on a caller's context.
    ''' </summary>
    Public Class CorrectionRequestsRepository
        Implements ICorrectionRequestsRepository

        Private ReadOnly _contextFactory As Func(Of Entities)
        ''' <summary>
        ''' A set, so marking the same request more than once still stages it once.
        ''' </summary>
        Private ReadOnly _changedRequests As New HashSet(Of CorrectionRequest)

        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
            _contextFactory = contextFactory
        End Sub

        Public Sub MarkAsChanged(correction As CorrectionRequest) Implements ICorrectionRequestsRepository.MarkAsChanged
            ' Nothing is ignored.
            If correction IsNot Nothing Then _changedRequests.Add(correction)
        End Sub

        ''' <summary>
        ''' The requests of the given types at the given workplaces booked in the interval, not
        ''' cancelled, with their employee, workplace, activity and event, and their posts with
        ''' those the user's employment has not read.
        ''' </summary>
        Public Function GetCorrectionRequests(workplaceIds As IEnumerable(Of Guid), correctionTypes As IEnumerable(Of CorrectionRequestType), userEmploymentId As Guid,
                                              intervallStart As Date, intervallEnd As Date) As IList(Of CorrectionRequest) Implements ICorrectionRequestsRepository.GetCorrectionRequests
            Dim workplaces = workplaceIds.ToList()
            ' Types are cast to Integer to compare with the Einsatztyp column.
            Dim types = correctionTypes.Select(Function(x) CInt(x)).ToList()
            Using context = _contextFactory()
                ' Workplace, business, department, employment and employee are inner joins, so a
                ' time whose workplace lacks a business or department is not returned. Activity is
                ' a left join. AsNoTracking is used because edits are written later through rows
                ' loaded by SaveChanges.
                Dim rows = (From time In context.ADR_ZeitenSet
                            Join workplace In context.FST_ArbeitsplätzeSet On time.ArbeitsplatzUID.Value Equals workplace.ArbeitsplatzUID
                            Join business In context.FST_BetriebeSet On workplace.BetriebUID Equals business.BetriebUID
                            Join department In context.FST_AbteilungenSet On workplace.AbteilungUID Equals department.AbteilungUID
                            Join employment In context.ADR_BeschäftigungenSet On time.BeschäftigungUID Equals employment.BeschäftigungUID
                            Join employee In context.ADRSet On employment.MitarbeiterUID Equals employee.MitarbeiterUID
                            Group Join activity In context.FST_TätigkeitenSet On time.TätigkeitUID.Value Equals activity.TätigkeitUID Into activities = Group
                            From activity In activities.DefaultIfEmpty()
                            Where types.Contains(time.Einsatztyp) AndAlso workplaces.Contains(workplace.ArbeitsplatzUID) AndAlso Not time.Storno AndAlso
                                  time.Buchungsdatum >= intervallStart AndAlso time.Buchungsdatum <= intervallEnd
                            Select time, workplace, business, department, employee.Rufname, employee.Suchcode, ActivityName = activity.Bezeichnung).AsNoTracking().ToList()
                ' A ParentUID of Guid.Empty means the request has no corrected time, so TimeId is
                ' Nothing.
                Dim requests = rows.Select(Function(x) New CorrectionRequest With {
                    .CorrectionId = x.time.ZeitUID, .CorrectionType = CType(x.time.Einsatztyp, CorrectionRequestType),
                    .TimeId = If(x.time.ParentUID = Guid.Empty, CType(Nothing, Guid?), x.time.ParentUID),
                    .EmploymentId = x.time.BeschäftigungUID, .EmploymentNickname = x.Rufname, .EmployeeId = x.Suchcode,
                    .BusinessId = x.business.BetriebUID, .BusinessName = x.business.Bezeichnung, .BusinessShortname = x.business.Kürzel, .BusinessColor = x.business.Farbe,
                    .DepartmentId = x.department.AbteilungUID, .DepartmentName = x.department.Bezeichnung, .DepartmentShortname = x.department.Kürzel, .DepartmentColor = x.department.Farbe,
                    .WorkplaceId = x.workplace.ArbeitsplatzUID, .WorkplaceName = x.workplace.Bezeichnung, .WorkplaceShortname = x.workplace.Kürzel,
                    .WorkplaceColor = x.workplace.Farbe, .WorkplaceSortId = x.workplace.SortId,
                    .ActivityId = x.time.TätigkeitUID.GetValueOrDefault(), .ActivityName = x.ActivityName, .EventId = x.time.VeranstaltungUID,
                    .Day = x.time.Buchungsdatum, .From = x.time.GerundetVon, .Until = x.time.GerundetBis, .Break = x.time.Pausendauer,
                    .State = CType(x.time.Status, ZeitenStatusEinsatz), .Note = x.time.Notiz, .IsDeleted = x.time.Storno}).ToList()
                ' Runs inside the same Using block, so it uses this context before it is disposed.
                SetPostCounts(context, requests, userEmploymentId)
                Return requests
            End Using
        End Function

        ''' <summary>
        ''' Counts the posts on each request (its linked root posts and their replies) and those of
        ''' them that the user's employment has not marked as read.
        ''' </summary>
        Private Shared Sub SetPostCounts(context As Entities, requests As List(Of CorrectionRequest), userEmploymentId As Guid)
            Dim requestIds = requests.Select(Function(x) x.CorrectionId).ToList()
            ' A request may be linked to several root posts or to none.
            Dim roots = context.PostZeitenSet.Where(Function(x) requestIds.Contains(x.ZeitUID)).Select(Function(x) New With {x.ZeitUID, x.PostUID}).ToList()
            ' Without linked posts, every request keeps the counts it was constructed with.
            If roots.Count = 0 Then Return
            Dim rootIds = roots.Select(Function(x) x.PostUID).ToList()
            ' Loads the root posts and every post whose RootUID is one of them.
            Dim posts = context.PostsSet.Where(Function(x) rootIds.Contains(x.PostUID) OrElse (x.RootUID.HasValue AndAlso rootIds.Contains(x.RootUID.Value))).
                Select(Function(x) New With {x.PostUID, x.RootUID}).ToList()
            Dim postIds = posts.Select(Function(x) x.PostUID).ToList()
            ' Only read marks whose receiver is the user's employment count.
            Dim read = New HashSet(Of Guid)(context.PostLesevermerkeSet.Where(Function(x) x.EmpfängerUID = userEmploymentId AndAlso postIds.Contains(x.PostUID)).Select(Function(x) x.PostUID))
            For Each request In requests
                Dim requestId = request.CorrectionId
                Dim requestRoots = roots.Where(Function(x) x.ZeitUID = requestId).Select(Function(x) x.PostUID).ToList()
                ' A post belongs to the request whose roots contain its RootUID, or its own id if
                ' it is a root. Example: root R with replies A and B, where the user has read R
                ' and A, gives AllPostsCount 3 and UnreadPostsCount 1.
                Dim requestPosts = posts.Where(Function(x) requestRoots.Contains(If(x.RootUID, x.PostUID))).ToList()
                request.AllPostsCount = requestPosts.Count
                request.UnreadPostsCount = requestPosts.Where(Function(x) Not read.Contains(x.PostUID)).Count()
            Next
        End Sub

        Public Sub ClearChanges() Implements ICorrectionRequestsRepository.ClearChanges
            _changedRequests.Clear()
        End Sub

        Public Sub SaveChanges() Implements ICorrectionRequestsRepository.SaveChanges
            ' The whole save uses a new context. The set is cleared only after context.SaveChanges
            ' has succeeded.
            Using context = _contextFactory()
                SaveChanges(context)
                context.SaveChanges()
                ClearChanges()
            End Using
        End Sub

        ''' <summary>Stages the edited state, times, break, note and cancellation of the changed requests.</summary>
        Public Sub SaveChanges(context As Entities)
            ' Nothing to stage; the context is not queried.
            If _changedRequests.Count = 0 Then Return
            Dim ids = _changedRequests.Select(Function(x) x.CorrectionId).ToList()
            ' Loads the changed rows as tracked entities in the caller's context so the edits
            ' below are saved.
            Dim rows = context.ADR_ZeitenSet.Where(Function(x) ids.Contains(x.ZeitUID)).ToDictionary(Function(x) x.ZeitUID)
            ' Requests whose row no longer exists are skipped without error.
            For Each request In _changedRequests.Where(Function(x) rows.ContainsKey(x.CorrectionId))
                Dim row = rows(request.CorrectionId)
                row.Status = request.State
                row.GerundetVon = request.From
                row.GerundetBis = request.Until
                row.Pausendauer = request.Break
                row.Notiz = request.Note
                row.Storno = request.IsDeleted
                ' Geändert takes the local time of the machine at staging.
                row.Geändert = Date.Now
            Next
        End Sub
    End Class
End Namespace
