' Keeps unsaved account inserts and updates in memory and maps accounts to and from GLKonten rows.
' Reads merge the pending items with the stored rows. Saving first copies changed models onto
' loaded rows, then adds the new ones. The caller, or the parameterless SaveChanges, commits the
' context and clears the queues.
Imports System.Data.Entity
Imports Models.Cashbook
Imports Lorvator.DataModels.HumanResources
Imports ExtensionMethods

Namespace Cashbook
Partial Public Class LorvatorAccountsRepository
    Implements ILorvatorAccountsRepository

    Private _contextFactory As Func(Of Entities)

    ''' <summary>
    ''' Pending inserts and updates, compared by LorvatorAccount equality.
    ''' </summary>
    Private _newAccounts As HashSet(Of LorvatorAccount) = New HashSet(Of LorvatorAccount)()

    ''' <summary>
    ''' Holds the caller's own instances, so edits made after MarkAsChanged but before the save are
    ''' still written.
    ''' </summary>
    Private _changedAccounts As HashSet(Of LorvatorAccount) = New HashSet(Of LorvatorAccount)()

    Public Sub New(ByVal contextFactory As Func(Of Entities))
        MyBase.New()
        If contextFactory Is Nothing Then Throw New ArgumentNullException("contextFactory")
        _contextFactory = contextFactory
    End Sub

    Public Sub Add(ByVal account As LorvatorAccount) Implements ILorvatorAccountsRepository.Add
        ' An account already marked as changed is queued for insert too. Adding first and then
        ' marking it puts it in both sets: the update pass finds no row for it, and the insert
        ' carries its current values.
        If account Is Nothing Then Exit Sub
        _newAccounts.Add(account)
    End Sub

    Public Sub MarkAsChanged(ByVal account As LorvatorAccount) Implements ILorvatorAccountsRepository.MarkAsChanged
        ' If an equal instance is already marked, the first one stays in the set, and its values
        ' are the ones written.
        If account Is Nothing OrElse _changedAccounts.Contains(account) Then Exit Sub
        _changedAccounts.Add(account)
    End Sub

    Public Function GetAccount(ByVal id As Guid) As LorvatorAccount Implements ILorvatorAccountsRepository.GetAccount
        ' Pending items are searched before the database, so an edited copy hides the stored row
        ' with the same id. If the id is found nowhere, the result is Nothing.
        Dim account As LorvatorAccount = _changedAccounts.Union(_newAccounts).Where(Function(x) x.AccountUID = id).FirstOrDefault()

        If account Is Nothing Then

            Using context As Entities = _contextFactory.Invoke()
                context.SetAsReadOnly()
                account = GetAccounts(context).Where(Function(x) x.AccountUID = id).FirstOrDefault()
            End Using
        End If

        Return account
    End Function

    Public Function GetAccounts() As IEnumerable(Of LorvatorAccount) Implements ILorvatorAccountsRepository.GetAccounts
        Dim result As IEnumerable(Of LorvatorAccount)

        Using context As Entities = _contextFactory.Invoke()
            context.SetAsReadOnly()
            ' ToList runs the query while the context is still open. The Union below is deferred
            ' over the live sets, so it reflects their contents when it is enumerated, and it
            ' throws if they change during enumeration.
            Dim list As List(Of LorvatorAccount) = GetAccounts(context).ToList()
            ' A stored row is dropped only if it equals a pending item. Because the pending sets
            ' come first, the pending instance is the one kept.
            result = _changedAccounts.Union(_newAccounts).Union(list).Select(Function(x) x)
        End Using

        Return result
    End Function

    Public Sub ClearChanges()
        _newAccounts.Clear()
        _changedAccounts.Clear()
    End Sub

    Public Sub SaveChanges() Implements ILorvatorAccountsRepository.SaveChanges
        Using context As Entities = _contextFactory.Invoke()
            context.Database.Connection.Open()
            SaveChanges(context)
            context.SaveChanges()
            ClearChanges()
        End Using
    End Sub

    ''' <summary>
    ''' Stages changes only and never commits. Updates run before inserts, and the update pass
    ''' queries stored rows alone.
    ''' </summary>
    Public Sub SaveChanges(ByVal context As Entities)
        If _changedAccounts.Count > 0 Then SaveChangedAccounts(context)
        If _newAccounts.Count > 0 Then SaveNewAccounts(context)
    End Sub

    Private Sub SaveChangedAccounts(ByVal context As Entities)
        If _changedAccounts.Count = 0 Then Exit Sub
        Dim ids As IEnumerable(Of Guid) = _changedAccounts.Select(Function(x) x.AccountUID)
        ' Contains becomes an IN query, so only rows already stored are loaded and tracked. The
        ' assignments below then become updates at commit, and any model with no matching row is
        ' skipped.
        Dim accountsDictionary As Dictionary(Of Guid, GLKonten) = context _
            .GLKontenSet _
            .Where(Function(x) ids.Contains(x.GLKontoUID)) _
            .ToDictionary(Function(x) x.GLKontoUID, Function(x) x)

        Dim account As GLKonten = Nothing

        For Each model As LorvatorAccount In _changedAccounts

            If accountsDictionary.TryGetValue(model.AccountUID, account) Then
                account.Bezeichnung = model.Name
                account.DashboardText = model.DashboardText
                account.DashboardZeile = model.DashboardLine
                account.Farbe = model.Color
                account.GLKontoUID = model.AccountUID
                account.GruppeUID = model.GroupUID
                account.Hinweis = model.Comment
                account.KategorieUID = model.CategoryUID
                account.Kürzel = model.Shortname
                account.Notiz = model.Note
                account.SortId = model.SortId
                account.SymbolUID = model.SymbolUID
            End If
        Next
    End Sub

    Private Sub SaveNewAccounts(ByVal context As Entities)
        ' The deferred Select is enumerated once, by AddRange, which marks the new entities for
        ' insert at commit.
        Dim newEntities As IEnumerable(Of GLKonten) = _newAccounts.Select(Function(x) New GLKonten() With {
            .Bezeichnung = x.Name,
            .DashboardText = x.DashboardText,
            .DashboardZeile = x.DashboardLine,
            .Farbe = x.Color,
            .GLKontoUID = x.AccountUID,
            .GruppeUID = x.GroupUID,
            .Hinweis = x.Comment,
            .KategorieUID = x.CategoryUID,
            .Kürzel = x.Shortname,
            .Notiz = x.Note,
            .SortId = x.SortId,
            .SymbolUID = x.SymbolUID
        })

        context.GLKontenSet.AddRange(newEntities)
    End Sub

    ''' <summary>
    ''' The stored rows as LorvatorAccount items; the query runs when the caller enumerates it.
    ''' </summary>
    Private Function GetAccounts(context As Entities) As IQueryable(Of LorvatorAccount)
        Return context.GLKontenSet.Select(Function(x) New LorvatorAccount With {
            .Name = x.Bezeichnung,
            .DashboardText = x.DashboardText,
            .DashboardLine = x.DashboardZeile,
            .Color = x.Farbe,
            .AccountUID = x.GLKontoUID,
            .GroupUID = x.GruppeUID,
            .Comment = x.Hinweis,
            .CategoryUID = x.KategorieUID,
            .Shortname = x.Kürzel,
            .Note = x.Notiz,
            .SortId = x.SortId,
            .SymbolUID = x.SymbolUID})
    End Function
End Class
End Namespace
