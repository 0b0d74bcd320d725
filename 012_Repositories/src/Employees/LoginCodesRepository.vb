' Keeps pending additions, edits and deletions of login codes in memory and writes them to an
' Entity Framework context on request. Reads query the database through a short-lived context,
' then overlay the pending sets so callers see uncommitted work. SaveChanges only stages updates,
' removals and inserts on a caller-supplied context without saving it. ClearChanges empties the
' sets, so it belongs after a successful save, or the same work is staged again.
Imports System.Data.Entity
Imports HumanResources = Lorvator.DataModels.HumanResources
Imports HumanResourcesEnums
Imports Models.Employees

Namespace Employees
Public Class LoginCodesRepository
    Implements ILoginCodesRepository

#Region " Fields "

    Private ReadOnly _contextFactory As Func(Of HumanResources.Entities)
    Private ReadOnly _changed As New HashSet(Of LoginCode)
    ''' <summary>
    ''' Only Ids are kept for deletions, because removal needs nothing but the key.
    ''' </summary>
    Private ReadOnly _deleted As New HashSet(Of Guid)
    Private ReadOnly _new As New HashSet(Of LoginCode)

#End Region

#Region " Constructors "

    Public Sub New(contextFactory As Func(Of HumanResources.Entities))

        If contextFactory Is Nothing _
        Then Throw New ArgumentNullException(NameOf(contextFactory))

        _contextFactory = contextFactory

    End Sub

#End Region

#Region " Methodes "

    Public Sub Add(code As LoginCode) Implements ILoginCodesRepository.Add

        If code IsNot Nothing Then _new.Add(code)

    End Sub

    Public Sub Delete(code As LoginCode) Implements ILoginCodesRepository.Delete

        ' The Id check makes repeated deletes of the same code a no-op.
        If code IsNot Nothing AndAlso Not _deleted.Contains(code.Id) Then

            ' A code added in this session has no row yet, so dropping it from _new is enough;
            ' only stored codes get their Id queued for removal.
            If _new.Contains(code) Then
                _new.Remove(code)
            Else
                _deleted.Add(code.Id)
            End If

            ' Clearing any pending edit keeps SaveChanged from updating a row that is about to be
            ' removed.
            _changed.Remove(code)

        End If

    End Sub

    Public Sub MarkAsChanged(code As LoginCode) Implements ILoginCodesRepository.MarkAsChanged

        ' Codes still in _new are skipped because SaveNew inserts their current values anyway.
        If code IsNot Nothing AndAlso Not _new.Contains(code) Then
            _changed.Add(code)
        End If

    End Sub

    Public Function GetLoginCodes(employmentIds As IEnumerable(Of Guid)) As IList(Of LoginCode) _
    Implements ILoginCodesRepository.GetLoginCodes

        ' Null or empty input returns an empty array without touching the database.
        If employmentIds Is Nothing OrElse employmentIds.Count = 0 _
        Then Return {}

        Dim codes = GetLoginCodes(Function(x) employmentIds.Contains(x.BeschäftigungUID))

        If _changed.Count > 0 OrElse _deleted.Count > 0 Then
            ' Example: the database returns A, B and C for employment E, A was edited and B
            ' deleted. A and B are removed here, and the edited A is re-added below, giving C and
            ' the edited A plus any new codes for E.
            Dim excluded = New HashSet(Of Guid)(_changed.[Select](Function(x) x.Id).Union(_deleted))
            codes.RemoveAll(Function(x) excluded.Contains(x.Id))
        End If

        If _changed.Count > 0 OrElse _new.Count > 0 Then
            ' In-memory items are filtered by their current EmploymentId, so an edited code moved
            ' to another employment drops out of this result.
            Dim conditionFunc = Function(x As LoginCode) employmentIds.Contains(x.EmploymentId)
            codes.AddRange(_changed.Where(conditionFunc))
            codes.AddRange(_new.Where(conditionFunc))
        End If

        Return codes

    End Function

    Private Function GetLoginCodes(
        query As Expressions.Expression(Of Func(Of HumanResources.ADR_LoginCodes, Boolean))
    ) As List(Of LoginCode)

        Using context = _contextFactory.Invoke()
            context.SetAsReadOnly()
            ' The shared overload materializes with ToList, so the query finishes before the
            ' context is disposed.
            Return GetLoginCodes(context, query)
        End Using

    End Function

    Private Shared Function GetLoginCodes(
        context As HumanResources.Entities,
        query As Expressions.Expression(Of Func(Of HumanResources.ADR_LoginCodes, Boolean))
    ) As List(Of LoginCode)

        ' Username is read through the related FST_Benutzer row.
        Return context.ADR_LoginCodesSet _
            .Where(query) _
            .Select(Function(code) New LoginCode With {
                .EmploymentId = code.BeschäftigungUID,
                .Id = code.LoginCodeUID,
                .IsActive = code.Aktiv,
                .LoginCode = code.LoginCode,
                .LoginName = code.Benutzer,
                .Type = code.Gültigkeitsbereich,
                .UserId = code.BenutzerUID,
                .Username = code.FST_Benutzer.Anmeldename,
                .WebPassword = code.WebPasswort
            }) _
            .ToList()

    End Function

    Public Sub ClearChanges() Implements ILoginCodesRepository.ClearChanges

        _changed.Clear()
        _deleted.Clear()
        _new.Clear()

    End Sub

    Public Sub SaveChanges(context As HumanResources.Entities)

        ' Updates run first, then removals, then inserts; the caller still has to save the
        ' context.
        If _changed.Count > 0 Then SaveChanged(context, _changed)
        If _deleted.Count > 0 Then SaveDeleted(context, _deleted)
        If _new.Count > 0 Then SaveNew(context, _new)

    End Sub

    Private Shared Sub SaveChanged(context As HumanResources.Entities, changed As IEnumerable(Of LoginCode))

        Dim changedIds = changed.Select(Function(x) x.Id)

        ' All queued rows are loaded in one query and keyed by Id for the loop below.
        Dim updateLookup = context.ADR_LoginCodesSet _
            .Where(Function(x) changedIds.Contains(x.LoginCodeUID)) _
            .ToDictionary(Function(x) x.LoginCodeUID, Function(x) x)

        Dim update As HumanResources.ADR_LoginCodes = Nothing

        For Each code In changed
            ' Edited codes whose row no longer exists are skipped silently.
            If updateLookup.TryGetValue(code.Id, update) Then
                update.Aktiv = code.IsActive
                update.Benutzer = code.LoginName
                update.BenutzerUID = code.UserId
                update.BeschäftigungUID = code.EmploymentId
                update.LoginCode = code.LoginCode
                update.WebPasswort = code.WebPassword
            End If
        Next

    End Sub

    Private Shared Sub SaveDeleted(context As HumanResources.Entities, deleted As IEnumerable(Of Guid))

        ' Matching rows are loaded first so the context can track and remove them.
        context.ADR_LoginCodesSet.RemoveRange(
            context.ADR_LoginCodesSet.Where(Function(x) deleted.Contains(x.LoginCodeUID)).ToList()
        )

    End Sub

    Private Shared Sub SaveNew(context As HumanResources.Entities, codes As IEnumerable(Of LoginCode))

        ' The projection is lazy and AddRange enumerates it; Id is copied so the stored row keeps
        ' the in-memory code's Id.
        Dim entities = codes.Select(Function(code) New HumanResources.ADR_LoginCodes With {
            .Aktiv = code.IsActive,
            .Benutzer = code.LoginName,
            .BenutzerUID = code.UserId,
            .BeschäftigungUID = code.EmploymentId,
            .Gültigkeitsbereich = code.Type,
            .LoginCode = code.LoginCode,
            .LoginCodeUID = code.Id,
            .WebPasswort = code.WebPassword
        })

        context.ADR_LoginCodesSet.AddRange(entities)

    End Sub

#End Region

End Class
End Namespace
