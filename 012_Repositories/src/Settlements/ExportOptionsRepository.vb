' Maps settlement-model export options between the domain type ModelExportOptions and the HR
' entity set FST_Abrechnungsmodelle_ExportoptionenSet, matching rows by model ID throughout.
' Pending additions, changes and deletions are held in the base class lists and are only staged
' onto a caller-supplied context by SaveChanges; committing is left to the caller. Reads open a
' fresh context per call, project rows into domain objects, and then pass the result to
' HandleLocalChanges keyed by model ID with a matching filter.
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports Lorvator.DataModels.HumanResources
Imports Models.Settlements

Namespace Settlements
Public Class ExportOptionsRepository
    Inherits RepositoryBase(Of ModelExportOptions)
    Implements IExportOptionsRepository


    ''' <summary>
    ''' Invoked once per read, so no context stays open between calls.
    ''' </summary>
    Private _contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities)

    Public Sub New(contextFactory As Func(Of Lorvator.DataModels.HumanResources.Entities))
        If contextFactory Is Nothing Then Throw New ArgumentNullException("contextFactory")
        _contextFactory = contextFactory
    End Sub

    Public Overrides Sub Add(options As ModelExportOptions) Implements IExportOptionsRepository.Add
        MyBase.Add(options)
    End Sub

    Public Overrides Sub Delete(options As ModelExportOptions) Implements IExportOptionsRepository.Delete
        MyBase.Delete(options)
    End Sub

    Public Overrides Sub MarkAsChanged(options As ModelExportOptions) Implements IExportOptionsRepository.MarkAsChanged
        MyBase.MarkAsChanged(options)
    End Sub

    Public Overrides Sub ClearChanges() Implements IExportOptionsRepository.ClearChanges
        MyBase.ClearChanges()
    End Sub

    ''' <summary>
    ''' Applies added, then changed, then deleted; an empty list is skipped, so no database query
    ''' runs for changes or deletions that are not pending.
    ''' </summary>
    Public Overloads Sub SaveChanges(context As Lorvator.DataModels.HumanResources.Entities)
        If _added.Count > 0 Then
            SaveAdded(context)
        End If
        If _changed.Count > 0 Then
            SaveChanged(context)
        End If
        If _deleted.Count > 0 Then
            SaveDeleted(context)
        End If
    End Sub

    Private Sub SaveAdded(context As Lorvator.DataModels.HumanResources.Entities)
        ' Enum values are stored as their integer values via CInt, and ModellUID comes from
        ' ModelId, the key later used for updates and deletes.
        context.FST_Abrechnungsmodelle_ExportoptionenSet.AddRange(_added.Select(Function(opt) New FST_Abrechnungsmodelle_Exportoptionen() With
                                  {.Buchungsdatum = CInt(opt.BookingDate),
                                   .Buchungsnotiz = opt.BookingNote,
                                   .Buchungstext = opt.BookingText,
                                   .ExportFeldArt = CInt(opt.FieldType),
                                   .ExportWert = CInt(opt.ExportValue),
                                   .GeldkontoUID = opt.MoneyAccountId,
                                   .KontoUID = opt.AccountId,
                                   .ModellUID = opt.ModelId,
                                   .Ziel = CInt(opt.Target)}))
    End Sub

    Private Sub SaveChanged(context As Lorvator.DataModels.HumanResources.Entities)
        Dim changedIds = _changed.Select(Function(x) x.ModelId)
        ' One query fetches every stored row whose ModellUID is among the changed IDs;
        ' ToDictionary throws if two fetched rows share a ModellUID.
        Dim export = context.FST_Abrechnungsmodelle_ExportoptionenSet.Where(Function(x) changedIds.Contains(x.ModellUID)).ToDictionary(Of Guid, FST_Abrechnungsmodelle_Exportoptionen)(Function(key) key.ModellUID, Function(value) value)
        Dim [option] As FST_Abrechnungsmodelle_Exportoptionen = Nothing
        For Each opt In _changed
            ' Options without a stored row are skipped silently, and ModellUID is left untouched
            ' because it is the match key; the edits land on entities the context fetched.
            If export.TryGetValue(opt.ModelId, [option]) Then
                [option].Buchungsdatum = CInt(opt.BookingDate)
                [option].Buchungsnotiz = opt.BookingNote
                [option].Buchungstext = opt.BookingText
                [option].ExportFeldArt = CInt(opt.FieldType)
                [option].ExportWert = CInt(opt.ExportValue)
                [option].GeldkontoUID = opt.MoneyAccountId
                [option].KontoUID = opt.AccountId
                [option].Ziel = CInt(opt.Target)
            End If
        Next
    End Sub

    Private Sub SaveDeleted(context As Lorvator.DataModels.HumanResources.Entities)
        Dim deletedIds = _deleted.Select(Function(x) x.ModelId)
        ' Removes every row whose ModellUID matches a deleted option; ToList loads the matches
        ' before RemoveRange receives them.
        context.FST_Abrechnungsmodelle_ExportoptionenSet.RemoveRange(context.FST_Abrechnungsmodelle_ExportoptionenSet.Where(Function(x) deletedIds.Contains(x.ModellUID)).ToList())
    End Sub


    Public Async Function GetAllExportOptionsAsync() As Task(Of IList(Of ModelExportOptions)) Implements IExportOptionsRepository.GetAllExportOptionsAsync
        ' The always-true predicate loads every row, and the matching local filter admits every
        ' pending item.
        Dim result = Await GetExportOptions(Function(x) True).ConfigureAwait(False)
        HandleLocalChanges(result,
                           Function(x) x.ModelId,
                           Function(x) True)
        Return result
    End Function

    Public Async Function GetExportOptionsAsync(modelIds As IEnumerable(Of Guid)) As Task(Of IList(Of ModelExportOptions)) Implements IExportOptionsRepository.GetExportOptionsAsync
        ' A null or empty ID list returns an empty list without opening a context; Count
        ' enumerates modelIds once here.
        If modelIds Is Nothing OrElse modelIds.Count = 0 Then Return New List(Of ModelExportOptions)
        ' The same ID set filters both the database rows and the pending local items, so only
        ' requested models are returned.
        Dim result = Await GetExportOptions(Function(x) modelIds.Contains(x.ModellUID)).ConfigureAwait(False)
        HandleLocalChanges(result,
                           Function(x) x.ModelId,
                           Function(x) modelIds.Contains(x.ModelId))
        Return result
    End Function

    Private Async Function GetExportOptions(query As Expression(Of Func(Of FST_Abrechnungsmodelle_Exportoptionen, Boolean))) As Task(Of List(Of ModelExportOptions))
        ' Because Return Await completes inside the Using block, the context is disposed only
        ' after the query has finished.
        Using context = _contextFactory.Invoke
            context.SetAsReadOnly()
            Return Await GetExportOptions(context, query).ConfigureAwait(False)
        End Using
    End Function

    Private Shared Async Function GetExportOptions(context As Lorvator.DataModels.HumanResources.Entities, query As Expression(Of Func(Of FST_Abrechnungsmodelle_Exportoptionen, Boolean))) As Task(Of List(Of ModelExportOptions))
        ' Stored integers are cast back to their enums inside the query projection, so ToListAsync
        ' yields domain objects directly, e.g. a stored Ziel of 2 becomes ModelTargets member 2.
        Return Await context.FST_Abrechnungsmodelle_ExportoptionenSet.Where(query).Select(Function(opt) New ModelExportOptions() With {
            .AccountId = opt.KontoUID,
            .BookingDate = CType(opt.Buchungsdatum, HumanResourcesEnums.Settlements.ModelBookingDate),
            .BookingNote = opt.Buchungsnotiz,
            .BookingText = opt.Buchungstext,
            .ExportValue = CType(opt.ExportWert, HumanResourcesEnums.Settlements.ModelExportValues),
            .FieldType = CType(opt.ExportFeldArt, HumanResourcesEnums.Settlements.ModelExportFieldTypes),
            .ModelId = opt.ModellUID,
            .MoneyAccountId = opt.GeldkontoUID,
            .Target = CType(opt.Ziel, HumanResourcesEnums.Settlements.ModelTargets)
        }).ToListAsync
    End Function
End Class
End Namespace
