' Tracks unsaved property edits in memory and writes them to the database through a context made
' by the injected factory. Add, Delete and MarkAsChanged only record pending work in three sets.
' SaveChanges then turns those sets into entity updates, deletions and inserts on one context,
' commits, and empties the sets. The read methods merge the pending sets over the stored rows, so
' callers see unsaved edits before they are saved.
Imports System.Data.Entity
Imports HumanResourcesEnums
Imports Lorvator.DataModels.HumanResources
Imports LiteDB
Imports Models.Common

Public Class PropertyRepository
    Implements IPropertyRepository

    ''' <summary>
    ''' Called once per save or read, and each call's context is disposed when that call ends.
    ''' </summary>
    Private _contextFactory As Func(Of Entities)

    ''' <summary>
    ''' Pending work between saves; membership in the two Property sets uses the Property type's own
    ''' equality, and deletions are kept only as ids.
    ''' </summary>
    Private _changed As New HashSet(Of [Property])()
    Private _deleted As New HashSet(Of Guid)()
    Private _added As New HashSet(Of [Property])()

    Public Sub New(contextFactory As Func(Of Entities))

        If contextFactory Is Nothing Then
            Throw New ArgumentNullException("contextFactory")
        End If

        Me._contextFactory = contextFactory
    End Sub

    Public Sub Add([property] As [Property]) Implements IPropertyRepository.Add
        If [property] IsNot Nothing AndAlso Not Me._added.Contains([property]) Then
            Me._added.Add([property])
        End If
    End Sub

    ''' <summary>
    ''' A property added since the last save is simply forgotten, so no row is ever inserted for it;
    ''' otherwise its id is queued for deletion. Either way any queued edit is dropped so a deleted
    ''' row is not also updated.
    ''' </summary>
    Public Sub Delete([property] As [Property]) Implements IPropertyRepository.Delete
        If [property] IsNot Nothing Then
            If Me._added.Contains([property]) Then
                Me._added.Remove([property])
            Else
                Me._deleted.Add([property].PropertyUID)
            End If

            Me._changed.Remove([property])
        End If
    End Sub

    Public Sub MarkAsChanged([property] As [Property]) Implements IPropertyRepository.MarkAsChanged
        If [property] IsNot Nothing AndAlso Not Me._changed.Contains([property]) Then
            Me._changed.Add([property])
        End If
    End Sub

#Region " Speichern "

    ''' <summary>
    ''' Speichert die Änderungen
    ''' </summary>
    Public Sub SaveChanges() Implements IPropertyRepository.SaveChanges
        Using db = Me._contextFactory.Invoke()
            ' Opening the connection by hand keeps one connection for the staging queries and the
            ' commit.
            db.Database.Connection.Open()

            ' If the commit throws, ClearChanges is never reached and the pending sets survive for
            ' another attempt.
            SaveChanges(db)
            db.SaveChanges()
            ClearChanges()
        End Using
    End Sub

    ''' <summary>
    ''' Speichert die Änderungen
    ''' 
    ''' <para>Jede Klasse, welche Propertys enthält, müssen zusammen gespeichert werden, sonst besteht die gefahr, dass Abhängigkeiten nicht gespeichert werden können.</para>
    ''' </summary>
    ''' <param name="context"></param>
    Public Sub SaveChanges(context As Entities)
        ' Only stages work on the given context; the caller must commit and then call
        ' ClearChanges. Updates are staged before deletions and inserts.
        If (Me._changed.Count > 0) Then
            SaveChangedProperties(context)
        End If

        If (Me._deleted.Count > 0) Then
            SaveDeletedProperties(context)
        End If

        If (Me._added.Count > 0) Then
            SaveNewProperties(context)
        End If
    End Sub

    Private Sub SaveChangedProperties(context As Entities)
        Dim ids As IEnumerable(Of Guid) = Me._changed.Select(Function(x) x.PropertyUID)

        ' Loads all affected rows in one query keyed by id, then copies every field from the
        ' edited object; enum values are stored as their Integer values.
        Dim query = context.FST_PropertiesSet.
            Where(Function(p) ids.Contains(p.PropertyUID)).
            ToDictionary(Function(p) p.PropertyUID, Function(p) p)

        Dim entity As FST_Properties = Nothing

        For Each Property1 In Me._changed
            ' Edits whose id has no stored row are skipped, for example a property that was added
            ' and marked as changed before its first save.
            If Not query.TryGetValue(Property1.PropertyUID, entity) Then
                Continue For
            End If

            entity.PropertyUID = Property1.PropertyUID
            entity.Typ = CType(Property1.Type, Integer)
            entity.Gültigkeitsbereich = CType(Property1.Scope, Integer)
            entity.Bezeichnung = Property1.Name
            entity.Kürzel = Property1.Acronym
            entity.PropertyKategorieUID = Property1.PropertyCategoryUID
            entity.PropertyGruppeUID = Property1.PropertyGroupUID
            entity.SortId = Property1.SortId
            entity.Farbe = Property1.Color
            entity.Icon = Property1.Icon
            entity.Hinweis = Property1.Remark
            entity.BetriebUID = Property1.CompanyUID
            entity.AbteilungUID = Property1.DepartmentUID
            entity.Aktiv = Property1.Active
            entity.WertTyp = CType(Property1.ValueType, Integer)
            entity.Storno = Property1.Storno
            entity.SpracheUID = Property1.SpeechUID
        Next
    End Sub

    Private Sub SaveDeletedProperties(context As Entities)
        ' Stub entities carrying only the key are marked Deleted, so the rows are removed by id
        ' without being loaded first.
        Dim items = Me._deleted.Select(Function(d) New FST_Properties() With {.PropertyUID = d})

        For Each item In items
            context.Entry(item).State = EntityState.Deleted
        Next
    End Sub

    Private Sub SaveNewProperties(context As Entities)
        ' Every field is copied as in SaveChangedProperties, so a new column has to be mapped in
        ' both places.
        Dim items = Me._added.
            Select(Function(a) New FST_Properties() With {
                       .PropertyUID = a.PropertyUID,
                       .Typ = CInt(a.Type),
                       .Gültigkeitsbereich = CInt(a.Scope),
                       .Bezeichnung = a.Name,
                       .Kürzel = a.Acronym,
                       .PropertyKategorieUID = a.PropertyCategoryUID,
                       .PropertyGruppeUID = a.PropertyGroupUID,
                       .SortId = a.SortId,
                       .Farbe = a.Color,
                       .Icon = a.Icon,
                       .Hinweis = a.Remark,
                       .BetriebUID = a.CompanyUID,
                       .AbteilungUID = a.DepartmentUID,
                       .Aktiv = a.Active,
                       .WertTyp = CType(a.ValueType, Integer),
                       .Storno = a.Storno,
                       .SpracheUID = a.SpeechUID})

        context.FST_PropertiesSet.AddRange(items)
    End Sub

#End Region

    ''' <summary>
    ''' Retrieves an property by id. (Immediate)
    ''' </summary>
    Public Function GetProperty(propertyUID As Guid) As [Property] Implements IPropertyRepository.GetProperty
        ' Pending changed and added properties come first, so unsaved edits win over stored
        ' values. Returns Nothing if the id is found in neither place or is pending deletion.
        Dim property1 = (From x In Me._changed.Union(Me._added)
               Where x.PropertyUID = propertyUID).FirstOrDefault()
        If property1 Is Nothing AndAlso Not Me._deleted.Contains(propertyUID) Then
            ' Stored rows are read only when no pending copy exists and the id is not queued for
            ' deletion.
            Using context = Me._contextFactory.Invoke().SetAsReadOnly()
                ' The id filter is composed onto the query, so only the matching row is fetched.
                property1 = (From x In GetProperties(context)
                        Where x.PropertyUID = propertyUID).FirstOrDefault()
            End Using
        End If
        Return property1
    End Function

    ''' <summary>
    ''' Retrieves a list of all property
    ''' </summary>
    ''' <returns>A list of all property.</returns>
    Private Function GetProperties(context As Entities) As IQueryable(Of [Property])
        ' Inner joins drop any property whose category or group row is missing and fill in those
        ' names. The query is deferred, so it must be enumerated before the context is disposed.
        Return From p In context.FST_PropertiesSet
           Join c In context.FST_PropertyKategorienSet On p.PropertyKategorieUID Equals c.PropertyKategorieUID
           Join g In context.FST_PropertyGruppenSet On p.PropertyGruppeUID Equals g.PropertyGruppeUID
           Select New Models.Common.Property With {
                    .PropertyUID = p.PropertyUID,
                    .Type = CType(p.Typ, PropertyTyp),
                    .Scope = CType(p.Gültigkeitsbereich, PropertyScope),
                    .Name = p.Bezeichnung,
                    .Acronym = p.Kürzel,
                    .PropertyCategoryUID = p.PropertyKategorieUID,
                    .PropertyCategory = c.Bezeichnung,
                    .PropertyGroupUID = p.PropertyGruppeUID,
                    .PropertyGroup = g.Bezeichnung,
                    .SortId = p.SortId,
                    .Color = p.Farbe,
                    .Icon = p.Icon,
                    .Remark = p.Hinweis,
                    .CompanyUID = p.BetriebUID,
                    .DepartmentUID = p.AbteilungUID,
                    .Active = p.Aktiv,
                    .ValueType = CType(p.WertTyp, PropertyWertTyp),
                    .Storno = p.Storno,
                    .SpeechUID = p.SpracheUID}

    End Function

    ''' <summary>
    ''' All properties, the unsaved ones in place of their stored rows.
    ''' </summary>
    Public Function GetProperties() As IEnumerable(Of [Property]) Implements IPropertyRepository.GetProperties
        Using context = Me._contextFactory.Invoke().SetAsReadOnly()
            ' Example: stored A, B, C with B changed, C deleted and D added gives pending ids B
            ' and C, stored rows A only, and the result A, edited B, D.
            Dim pending = Me._changed.Select(Function(x) x.PropertyUID).Union(Me._deleted).ToList()
            ' ToList runs the query while the context is still open.
            Dim result = GetProperties(context).Where(Function(x) Not pending.Contains(x.PropertyUID)).ToList()
            result.AddRange(Me._changed.Union(Me._added))
            Return result
        End Using
    End Function

    ''' <summary>
    ''' Discards all pending work without writing it; SaveChanges calls it after a successful
    ''' commit.
    ''' </summary>
    Public Sub ClearChanges() Implements IPropertyRepository.ClearChanges
        Me._added.Clear()
        Me._changed.Clear()
        Me._deleted.Clear()
    End Sub

End Class
