' Keeps score types in memory as pending additions, edits and deletions, and writes them to the
' Entity Framework context only when a save is called. It also reads stored rows back as new
' ScoreType objects. Add, MarkAsChanged and Delete only update three pending sets. SaveChanges
' then applies the changed, deleted and new sets to a context, and the parameterless overload also
' commits and clears them. Each read opens its own read-only context.
Imports System.Data.Entity
Imports Models.ScoreSystem
Imports System.Data.Entity.Core.Objects
Imports ExtensionMethods
Imports Lorvator.DataModels.HumanResources
Imports System.Linq.Expressions
Imports Models.HumanResources.Filter
Imports HumanResourcesEnums
Namespace ScoreSystem
<RepositoryComponent>
Public Class ScoreTypesRepository
    Implements IScoreTypeRepository, IDataComponent

    ''' <summary>
    ''' Invoked once per save or read, and each context it produces is disposed by the Using block
    ''' around it.
    ''' </summary>
    Private _contextFactory As Func(Of Entities)

    ''' <summary>
    ''' Pending new types are held by object reference, while pending deletions hold only Ids
    ''' because deleted rows are found by Id alone.
    ''' </summary>
    Private _new As New HashSet(Of ScoreType)
    Private _changed As New HashSet(Of ScoreType)
    Private _deleted As New HashSet(Of Guid)

    Public Sub New(contextFactory As Func(Of Entities))
        If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
        _contextFactory = contextFactory
    End Sub


#Region "Change Tracking"

    Public Sub Add(type As ScoreType) Implements IScoreTypeRepository.Add
        ' Adding the same object twice has no further effect.
        If type Is Nothing OrElse _new.Contains(type) Then Exit Sub
        _new.Add(type)
    End Sub

    Public Sub MarkAsChanged(type As ScoreType) Implements IScoreTypeRepository.MarkAsChanged
        ' A type still pending as new needs no update, because SaveNew copies its current values
        ' at save time.
        If type Is Nothing OrElse _new.Contains(type) OrElse _changed.Contains(type) Then Exit Sub
        _changed.Add(type)
    End Sub

    Public Sub Delete(type As ScoreType) Implements IScoreTypeRepository.Delete
        If type Is Nothing Then Exit Sub
        ' If the type was still pending as new, removing it is enough since it was never written.
        ' Otherwise its Id is queued for deletion, and its pending update is dropped so the row is
        ' not edited and removed in one save.
        If Not _new.Remove(type) Then
            _deleted.Add(type.Id)
            _changed.Remove(type)
        End If
    End Sub

    Public Sub ClearChanges() Implements IDataComponent.ClearChanges
        _new.Clear()
        _changed.Clear()
        _deleted.Clear()
    End Sub

#End Region

#Region "Save Changes"

    Public Sub SaveChanges() Implements IDataComponent.SaveChanges
        Using context = _contextFactory()
            ' Opening the connection here keeps one connection open across the lookup queries in
            ' SaveChanges(context) and the final commit.
            context.Database.Connection.Open()

            SaveChanges(context)

            context.SaveChanges()
            ' Reached only if the commit succeeded, so on an exception the pending sets remain for
            ' a retry.
            ClearChanges()
        End Using
    End Sub

    ''' <summary>
    ''' Used when several components share one context, so this neither commits nor clears, and the
    ''' caller must do both.
    ''' </summary>
    Public Sub SaveChanges(context As DataComponentContext) Implements IDataComponent.SaveChanges
        SaveChanges(context.EntitiesContext)
    End Sub

    Public Sub SaveChanges(context As Entities)

        If _changed.Count > 0 Then SaveChanged(context)
        If _deleted.Count > 0 Then SaveDeleted(context)
        If _new.Count > 0 Then SaveNew(context)

    End Sub

    Private Sub SaveNew(context As Entities)
        ' The projection runs lazily when AddRange enumerates it, using each type's values at that
        ' moment.
        Dim mapped = _new.Select(Function(typ) New Scoretypen With {.Bezeichnung = typ.Name, .Diagrammwert = typ.ValueTyp, .Farbe = typ.Color, .InGesamtscore = typ.SummaryTyp,
                         .Kürzel = typ.Shortname, .SortId = typ.SortId, .Standardfaktor = typ.DefaultFactor, .Standardwert = typ.DefaultValue, .TypUID = typ.Id})
        context.ScoretypenSet.AddRange(mapped)
    End Sub


    Private Sub SaveChanged(context As Entities)
        ' Evaluated against the in-memory set, so Contains below becomes an IN list of these Ids
        ' in the query.
        Dim changedIds = (From s In _changed Select s.Id)
        Dim dict = context.ScoretypenSet.
                        Where(Function(s) changedIds.Contains(s.TypUID)).
                        ToDictionary(Function(k) k.TypUID, Function(v) v)

        Dim current As Scoretypen = Nothing
        For Each type As ScoreType In _changed
            ' A changed type whose row is not in the database is skipped without an error.
            If dict.TryGetValue(type.Id, current) Then
                With current
                    .Bezeichnung = type.Name
                    .Diagrammwert = type.ValueTyp
                    .Farbe = type.Color
                    .InGesamtscore = type.SummaryTyp
                    .Kürzel = type.Shortname
                    .SortId = type.SortId
                    .Standardfaktor = type.DefaultFactor
                    .Standardwert = type.DefaultValue
                End With
            End If
        Next
    End Sub

    Private Sub SaveDeleted(context As Entities)
        ' Matching rows are loaded and marked for removal, and the actual delete happens when the
        ' context is committed.
        context.ScoretypenSet.RemoveRange(context.ScoretypenSet.Where(Function(s) _deleted.Contains(s.TypUID)))
    End Sub

#End Region


    Public Function GetScoreTypes() As IList(Of ScoreType) Implements IScoreTypeRepository.GetScoreTypes
        Using context = _contextFactory.Invoke.SetAsReadOnly
            Return GetScoreTypes(context)
        End Using
    End Function

    Private Function GetScoreTypes(context As Entities) As IList(Of ScoreType)
        Return (From type In context.ScoretypenSet
                Select New ScoreType With
                {.Color = type.Farbe,
                 .DefaultFactor = type.Standardfaktor,
                 .DefaultValue = type.Standardwert,
                 .Id = type.TypUID,
                 .Name = type.Bezeichnung,
                 .Shortname = type.Kürzel,
                 .SortId = type.SortId,
                 .SummaryTyp = type.InGesamtscore,
                 .ValueTyp = type.Diagrammwert}
                ).ToList
    End Function

    Public Function GetScoreTypes(cardId As Guid) As IList(Of ScoreType) Implements IScoreTypeRepository.GetScoreTypes
        Using context = _contextFactory.Invoke.SetAsReadOnly
            Return GetScoreTypes(context, cardId)
        End Using
    End Function

    ''' <summary>
    ''' Public so that a caller holding an open context can reuse it.
    ''' </summary>
    Public Function GetScoreTypes(context As Entities, cardId As Guid) As IList(Of ScoreType)

        ' Not executed on its own: it is composed into the query below as a subquery, giving one
        ' database round trip.
        Dim cardTypeIds = (From s In context.ScoreCardTypenSet Where s.CardUID = cardId Select s.TypUID)

        Return (From type In context.ScoretypenSet
                Where cardTypeIds.Contains(type.TypUID)
                    Select New ScoreType With
                    {.Color = type.Farbe,
                     .DefaultFactor = type.Standardfaktor,
                     .DefaultValue = type.Standardwert,
                     .Id = type.TypUID,
                     .Name = type.Bezeichnung,
                     .Shortname = type.Kürzel,
                     .SortId = type.SortId,
                     .SummaryTyp = type.InGesamtscore,
                     .ValueTyp = type.Diagrammwert}
                    ).ToList
    End Function

End Class
End Namespace
