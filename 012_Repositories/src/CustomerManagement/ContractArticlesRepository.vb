' Keeps contract article edits in memory until they are saved. Added and modified models wait in
' two sets, and reads merge them over rows loaded from a fresh context that the factory creates
' for each call. Reads drop stored rows whose ids are pending as changed, filter both sides by
' deletion and validity day, and union the two. SaveChanges opens one context, copies changed
' models onto their existing rows, stages new rows, commits, and then empties both sets.
' ClearChanges discards pending work without writing anything.
Imports System.Data.Entity
Imports System.Runtime.CompilerServices
Imports Models
Imports Models.CustomerManagement
Imports Lorvator
Imports Lorvator.DataModels
Imports Lorvator.DataModels.HumanResources
Namespace CustomerManagement
    Partial Public Class ContractArticlesRepository
        Implements IContractArticlesRepository

        ''' <summary>
        ''' A new context is created for each operation and disposed at its end, so returned models
        ''' are not attached to any context.
        ''' </summary>
        Private _contextFactory As Func(Of HumanResources.Entities)
        ''' <summary>
        ''' Holds models edited or soft-deleted since the last save or clear; they are matched to
        ''' stored rows by ArticleUID at save time. The HashSet uses the model's equality, so the
        ''' same instance is kept only once.
        ''' </summary>
        Private _changedArticles As New HashSet(Of ContractArticle)
        ''' <summary>
        ''' Holds models pending insert; Delete takes an article out of here so that a never-saved
        ''' article is not written.
        ''' </summary>
        Private _newArticles As New HashSet(Of ContractArticle)

        Public Sub New(contextFactory As Func(Of HumanResources.Entities))
            If contextFactory Is Nothing Then
                Throw New System.ArgumentNullException("contextFactory")
            End If
            _contextFactory = contextFactory
        End Sub

        ''' <summary>
        ''' Null is ignored, and adding the same instance twice keeps one entry. Nothing is written
        ''' until SaveChanges.
        ''' </summary>
        Public Sub Add(article As ContractArticle) Implements IContractArticlesRepository.Add
            If article IsNot Nothing AndAlso Not _newArticles.Contains(article) Then
                _newArticles.Add(article)
            End If
        End Sub

        Public Sub Delete(article As ContractArticle) Implements IContractArticlesRepository.Delete
            If article IsNot Nothing Then
                ' An article still pending as new is dropped from the insert and change sets, so
                ' it is forgotten. An already stored article is soft-deleted through IsDeleted,
                ' which is saved as Storno, and tracked as changed.
                If _newArticles.Contains(article) Then
                    _newArticles.Remove(article)
                    _changedArticles.Remove(article)
                Else
                    article.IsDeleted = True
                    _changedArticles.Add(article)
                End If
            End If
        End Sub

        ''' <summary>
        ''' An article passed to Add and then marked as changed sits in both sets;
        ''' SaveChangedArticles finds no stored row for it and skips it, while SaveNewArticles
        ''' inserts it.
        ''' </summary>
        Public Sub MarkAsChanged(article As ContractArticle) Implements IContractArticlesRepository.MarkAsChanged
            If article IsNot Nothing AndAlso Not _changedArticles.Contains(article) Then
                _changedArticles.Add(article)
            End If
        End Sub

        ''' <summary>
        ''' Pending models win over the store, so an unsaved edit is returned instead of the stored
        ''' copy. The store lookup uses the unfiltered query, so soft-deleted and out-of-range rows
        ''' are found too. Returns Nothing when neither side has the id.
        ''' </summary>
        Public Function GetArticle(id As Guid) As ContractArticle Implements IContractArticlesRepository.GetArticle
            Dim article = _changedArticles.Union(_newArticles).Where(Function(x) x.ArticleUID = id).FirstOrDefault()
            If article Is Nothing Then
                Using context = _contextFactory.Invoke()
                    article = GetArticles(context).Where(Function(x) x.ArticleUID = id).FirstOrDefault()
                End Using
            End If
            Return article
        End Function

        Public Function GetArticles(Optional filter As ContractArticlesFilter = Nothing) As IEnumerable(Of ContractArticle) Implements IContractArticlesRepository.GetArticles
            Using context = _contextFactory.Invoke()

                context.SetAsReadOnly()

                Dim getOld As Boolean = If(filter?.GetOld, False)
                Dim getDeleted As Boolean = If(filter?.GetDeleted, False)
                Dim getFuture As Boolean = If(filter?.GetFuture, False)
                Dim day = If(filter Is Nothing, Nothing, filter.ForDay?.Date)
                ' Without a filter day, today's date is used. A row is left out as future when
                ' ValidFrom is after nDay, and as old when ValidTo is before nDay; a ValidTo equal
                ' to nDay still counts as current.
                Dim nDay = If(day.HasValue, day.GetValueOrDefault(), Date.Now.Date)
                ' Stored rows with these ids are excluded so that the edited in-memory version
                ' replaces them, rather than both a stale copy and the edit appearing.
                Dim changedIds = From x In _changedArticles Select x.ArticleUID

                ' ToList runs the database query before End Using disposes the context. The union
                ' with the pending sets is deferred and runs in memory when the caller enumerates
                ' the result.
                Dim value = GetArticles(context).Where(Function(x) Not changedIds.Contains(x.ArticleUID) _
                        AndAlso (getDeleted OrElse Not x.IsDeleted) _
                        AndAlso (getOld OrElse x.ValidTo Is Nothing OrElse x.ValidTo >= nDay) _
                        AndAlso (getFuture OrElse x.ValidFrom <= nDay)).ToList()

                ' Pending models pass through the same filters, so a soft-deleted pending article
                ' stays hidden unless GetDeleted is set. Union also drops duplicate models.
                Return value.
                    Union(_newArticles.Union(_changedArticles).Where(Function(x) (getDeleted OrElse Not x.IsDeleted) _
                        AndAlso (getOld OrElse x.ValidTo Is Nothing OrElse x.ValidTo >= nDay) _
                        AndAlso (getFuture OrElse x.ValidFrom <= nDay)))

            End Using

        End Function

        ''' <summary>
        ''' The stored rows as models, the reverse of the save mapping; the query runs when the caller
        ''' enumerates it.
        ''' </summary>
        Private Shared Function GetArticles(context As Entities) As IQueryable(Of ContractArticle)
            Return context.FST_VertragsartikelSet.Select(Function(x) New ContractArticle With {
                .Id = x.ArtikelNr, .ArticleUID = x.ArtikelUID, .Name = x.Bezeichnung, .SalesAccount = x.Erlöskonto,
                .ExportAccount = x.Exportkonto, .Color = x.Farbe, .BookingAccount = x.FibuKonto,
                .MoneyAccountUID = x.GeldkontoUID, .LorvatorAccountUID = x.GLKontoUID, .GroupUID = x.GruppeUID,
                .ValidFrom = x.GültigAb, .ValidTo = x.GültigBis, .CategoryUID = x.KategorieUID, .Shortname = x.Kürzel,
                .Note = x.Notiz, .SortId = x.SortId, .DefaultAmountBrutto = x.StandardBetragBrutto,
                .DefaultAmountTax = x.StandardBetragMwSt, .DefaultAmountNetto = x.StandardBetragNetto,
                .IsDeleted = x.Storno})
        End Function

        ''' <summary>
        ''' Discards pending work without touching the store. Models already handed out keep any
        ''' edits made to them.
        ''' </summary>
        Public Sub ClearChanges() Implements IContractArticlesRepository.ClearChanges
            _changedArticles.Clear()
            _newArticles.Clear()
        End Sub

        ''' <summary>
        ''' The connection is opened explicitly so both write steps and the commit share it.
        ''' ClearChanges runs only after context.SaveChanges returns, so pending changes survive an
        ''' exception and can be saved again.
        ''' </summary>
        Public Sub SaveChanges() Implements IContractArticlesRepository.SaveChanges
            Using context As HumanResources.Entities = _contextFactory()
                context.Database.Connection.Open()
                SaveChanges(context)
                context.SaveChanges()
                ClearChanges()
            End Using
        End Sub

        ''' <summary>
        ''' Lets a caller write into its own context. This overload neither calls
        ''' context.SaveChanges nor clears the sets, so the caller must do both. Changed articles
        ''' are applied before new ones.
        ''' </summary>
        Public Sub SaveChanges(ByVal context As HumanResources.Entities)
            If _changedArticles.Count > 0 Then
                SaveChangedArticles(context)
            End If
            If _newArticles.Count > 0 Then
                SaveNewArticles(context)
            End If
        End Sub

        ''' <summary>
        ''' Loads every row matching a changed id in one query, keyed by ArtikelUID; duplicate
        ''' ArtikelUID values in the store make ToDictionary throw. Changed models without a stored
        ''' row are skipped.
        ''' </summary>
        Private Sub SaveChangedArticles(ByVal context As HumanResources.Entities)
            Dim changedIds = From x In _changedArticles Select x.ArticleUID
            Dim existingArticles As Dictionary(Of Guid, FST_Vertragsartikel) = (
                From x In context.FST_VertragsartikelSet
                Where changedIds.Contains(x.ArtikelUID)
                ).ToDictionary(Function(x) x.ArtikelUID, Function(x) x)
            Dim article As FST_Vertragsartikel = Nothing
            For Each modifiedArticle In _changedArticles
                If existingArticles.TryGetValue(modifiedArticle.ArticleUID, article) Then

                    ' Every mapped column is overwritten, ArtikelUID included with its unchanged
                    ' value. The context's change tracking turns these assignments into updates on
                    ' commit.
                    With article
                        .ArtikelNr = modifiedArticle.Id
                        .ArtikelUID = modifiedArticle.ArticleUID
                        .Bezeichnung = modifiedArticle.Name
                        .Erlöskonto = modifiedArticle.SalesAccount
                        .Exportkonto = modifiedArticle.ExportAccount
                        .Farbe = modifiedArticle.Color
                        .FibuKonto = modifiedArticle.BookingAccount
                        .GeldkontoUID = modifiedArticle.MoneyAccountUID
                        .GLKontoUID = modifiedArticle.LorvatorAccountUID
                        .GruppeUID = modifiedArticle.GroupUID
                        .GültigAb = modifiedArticle.ValidFrom
                        .GültigBis = modifiedArticle.ValidTo
                        .KategorieUID = modifiedArticle.CategoryUID
                        .Kürzel = modifiedArticle.Shortname
                        .Notiz = modifiedArticle.Note
                        .SortId = modifiedArticle.SortId
                        .StandardBetragBrutto = modifiedArticle.DefaultAmountBrutto
                        .StandardBetragMwSt = modifiedArticle.DefaultAmountTax
                        .StandardBetragNetto = modifiedArticle.DefaultAmountNetto
                        .Storno = modifiedArticle.IsDeleted
                    End With
                End If
            Next
        End Sub

        Private Sub SaveNewArticles(ByVal context As HumanResources.Entities)

            ' This is a deferred query; AddRange enumerates it once and creates one entity for
            ' each pending model.
            Dim entities = From x In _newArticles
                           Select New FST_Vertragsartikel() With {
                            .ArtikelNr = x.Id,
                            .ArtikelUID = x.ArticleUID,
                            .Bezeichnung = x.Name,
                            .Erlöskonto = x.SalesAccount,
                            .Exportkonto = x.ExportAccount,
                            .Farbe = x.Color,
                            .FibuKonto = x.BookingAccount,
                            .GeldkontoUID = x.MoneyAccountUID,
                            .GLKontoUID = x.LorvatorAccountUID,
                            .GruppeUID = x.GroupUID,
                            .GültigAb = x.ValidFrom,
                            .GültigBis = x.ValidTo,
                            .KategorieUID = x.CategoryUID,
                            .Kürzel = x.Shortname,
                            .Notiz = x.Note,
                            .SortId = x.SortId,
                            .StandardBetragBrutto = x.DefaultAmountBrutto,
                            .StandardBetragMwSt = x.DefaultAmountTax,
                            .StandardBetragNetto = x.DefaultAmountNetto,
                            .Storno = x.IsDeleted
                           }

            ' The rows are only staged here; they are inserted when the context is saved.
            context.FST_VertragsartikelSet.AddRange(entities)
        End Sub

    End Class

End Namespace
