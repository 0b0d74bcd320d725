' Keeps a unit-of-work style buffer of customer project partners that are added, edited or removed
' in memory, and writes them to the database in one pass. Reads build each partner by joining
' partner rows with contact rows, and GetItem and GetItems fold in the pending buffers so callers
' see unsaved edits. Add, MarkAsChanged and Delete only update the three sets, which SaveChanges
' turns into updates, removals and inserts before it clears them. Every query or save opens a
' fresh context from the factory and disposes it afterwards.
Imports Models.CustomerManagement
Imports Models.Repositories
Imports Lorvator.DataModels.HumanResources
Imports System.Data.Entity

Namespace CustomerManagement
Public Class ProjectPartnersRepository
    Implements IGenericRepository(Of CustomerProjectPartner)

    ''' <summary>
    ''' Called once per read or save, and each context it returns is disposed by the caller.
    ''' </summary>
    Private _contextFactory As Func(Of Entities)
    Private _changedPartners As New HashSet(Of CustomerProjectPartner)
    ''' <summary>
    ''' Holds only ids, because a deleted partner's values are never written and database rows are
    ''' matched by key.
    ''' </summary>
    Private _deletedPartners As New HashSet(Of Guid)
    Private _newPartners As New HashSet(Of CustomerProjectPartner)

    Public Sub New(contextFactory As Func(Of Entities))
        If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
        _contextFactory = contextFactory
    End Sub


    Public Sub Add(item As CustomerProjectPartner) Implements IGenericRepository(Of CustomerProjectPartner).Add
        If item IsNot Nothing AndAlso Not _newPartners.Contains(item) Then
            _newPartners.Add(item)
        End If
    End Sub

    ''' <summary>
    ''' A partner that was only added is dropped from the new set and never reaches the database;
    ''' otherwise its id is queued for removal. In both cases any pending edit is discarded.
    ''' </summary>
    Public Sub Delete(item As CustomerProjectPartner) Implements IGenericRepository(Of CustomerProjectPartner).Delete
        If item IsNot Nothing AndAlso Not _deletedPartners.Contains(item.PartnerUID) Then
            If _newPartners.Contains(item) Then
                _newPartners.Remove(item)
            Else
                _deletedPartners.Add(item.PartnerUID)
            End If

            _changedPartners.Remove(item)
        End If
    End Sub

    ''' <summary>
    ''' Items still pending as new are skipped, since the insert in SaveNewPartners already reads
    ''' their current values.
    ''' </summary>
    Public Sub MarkAsChanged(item As CustomerProjectPartner) Implements IGenericRepository(Of CustomerProjectPartner).MarkAsChanged
        If item IsNot Nothing AndAlso Not _changedPartners.Contains(item) AndAlso
            Not _newPartners.Contains(item) Then
            _changedPartners.Add(item)
        End If
    End Sub

    ''' <summary>
    ''' Returns the first CustomerProjectPartner that matches the given Guid ID.
    ''' It first checks if the object was loaded into this repository before it
    '''  queries the context. Returns Nothing if no partner matches.
    ''' </summary>
    Public Function GetItem(id As Guid) As CustomerProjectPartner Implements IGenericRepository(Of CustomerProjectPartner).GetItem
        ' The lookup order is changed, then new, then the database, so unsaved edits take priority
        ' over stored rows.
        Dim partner = _changedPartners.FirstOrDefault(Function(x) x.PartnerUID = id)

        If partner Is Nothing Then partner = _newPartners.FirstOrDefault(Function(x) x.PartnerUID = id)

        ' A deleted id returns Nothing without touching the database, even though its row still
        ' exists until the next save.
        If partner Is Nothing AndAlso Not _deletedPartners.Contains(id) Then
            Using context = _contextFactory.Invoke
                partner = GetPartners(context).FirstOrDefault(Function(x) x.PartnerUID = id)
            End Using
        End If

        Return partner
    End Function

    ''' <summary>
    ''' Returns all CustomerProjectPartner objects that match the given condition.
    ''' If the changed objects aren't saved to the context yet, they will use the local cache.
    ''' </summary>
    Public Function GetItems(query As IQuery(Of CustomerProjectPartner)) As IEnumerable(Of CustomerProjectPartner) Implements IGenericRepository(Of CustomerProjectPartner).GetItems
        If query Is Nothing Then Throw New ArgumentNullException(NameOf(query))

        Using context = _contextFactory.Invoke
            ' With nothing pending, the query runs straight against the database. ToList runs it
            ' before the Using block disposes the context.
            If _changedPartners.Count = 0 AndAlso _deletedPartners.Count = 0 AndAlso _newPartners.Count = 0 Then
                Return GetPartners(context).Where(query.AsExpression).ToList
            Else
                Return GetItemsWithCache(context, query)
            End If
        End Using
    End Function

    Private Function GetItemsWithCache(context As Entities, query As IQuery(Of CustomerProjectPartner)) As IEnumerable(Of CustomerProjectPartner)
        ' Changed and deleted ids are left out of the database results. Changed items come back
        ' from memory instead, and deleted ones do not come back at all.
        Dim ignoredIds = _changedPartners.Select(Function(x) x.PartnerUID).Union(_deletedPartners)

        Dim contextData = GetPartners(context).
            Where(Function(x) Not ignoredIds.Contains(x.PartnerUID)).
            Where(query.AsExpression).
            ToList

        ' The same expression is run in memory over the pending items. For example, with stored
        ' rows A and B, A edited, B deleted and C new, the database part returns nothing and this
        ' part returns the edited A and C, provided both match the query.
        Dim cacheData = _changedPartners.Union(_newPartners).AsQueryable.Where(query.AsExpression)

        contextData.AddRange(cacheData)

        Return contextData
    End Function

    ''' <summary>
    ''' This is an inner join, so a partner whose contact row is missing is left out. Name comes
    ''' from the contact's Rufname and is never written back.
    ''' </summary>
    Private Function GetPartners(context As Entities) As IQueryable(Of CustomerProjectPartner)
        Return context.KundenprojektpartnerSet.Join(context.AnsprechpartnerSet,
                                                    Function(partner) partner.AnsprechpartnerUID,
                                                    Function(contact) contact.AnsprechpartnerUID,
                                                    Function(partner, contact) New CustomerProjectPartner With { .ContactPersonUID = partner.AnsprechpartnerUID,
                                                                                                                .Function = partner.Funktion,
                                                                                                                .Name = contact.Rufname,
                                                                                                                .PartnerUID = partner.ProjektpartnerUID,
                                                                                                                .ProjectUID = partner.ProjektUID,
                                                                                                                .SortId = partner.SortId
                                                                                                               })
    End Function

    Public Sub ClearChanges() Implements IGenericRepository(Of CustomerProjectPartner).ClearChanges
        _changedPartners.Clear()
        _deletedPartners.Clear()
        _newPartners.Clear()
    End Sub

    ''' <summary>
    ''' Saves all pending changes to the database
    ''' </summary>
    Sub SaveChanges() Implements IGenericRepository(Of CustomerProjectPartner).SaveChanges
        ' ClearChanges runs only after context.SaveChanges returns, so if the save throws, the
        ' pending sets stay intact and can be retried.
        If _changedPartners.Count <> 0 OrElse _deletedPartners.Count <> 0 OrElse _newPartners.Count <> 0 Then
            Using context = _contextFactory.Invoke
                context.Database.Connection.Open()
                SaveChanges(context)
                context.SaveChanges()
                ClearChanges()
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Stages the pending work into a context supplied by the caller but does not commit it or
    ''' clear the sets. The caller must call context.SaveChanges and then ClearChanges. Updates are
    ''' staged first, then removals, then inserts.
    ''' </summary>
    Public Sub SaveChanges(context As Entities)
        If _changedPartners.Count > 0 Then SaveChangedPartners(context)
        If _deletedPartners.Count > 0 Then SaveDeletedPartners(context)
        If _newPartners.Count > 0 Then SaveNewPartners(context)
    End Sub

    Private Sub SaveChangedPartners(context As Entities)
        ' Partners also queued for deletion are left out, so they are not loaded only to be
        ' edited.
        Dim changedPartnersIDs = _changedPartners.Where(Function(x) Not _deletedPartners.Contains(x.PartnerUID)).Select(Function(x) x.PartnerUID)
        Dim changedPartners = context.KundenprojektpartnerSet.Where(Function(x) changedPartnersIDs.Contains(x.ProjektpartnerUID)).ToList

        For Each partner In _changedPartners
            Dim entry = changedPartners.FirstOrDefault(Function(x) x.ProjektpartnerUID = partner.PartnerUID)

            ' A changed partner whose row no longer exists is skipped silently.
            If entry IsNot Nothing Then
                entry.AnsprechpartnerUID = partner.ContactPersonUID
                entry.Funktion = partner.Function
                entry.ProjektUID = partner.ProjectUID
                entry.SortId = partner.SortId
            End If
        Next
    End Sub

    Private Sub SaveDeletedPartners(context As Entities)
        ' Matching rows are loaded into the context first, and only then marked for removal.
        context.KundenprojektpartnerSet.RemoveRange( _
                context.KundenprojektpartnerSet. _
                Where(Function(x) _deletedPartners.Contains(x.ProjektpartnerUID)))
    End Sub

    Private Sub SaveNewPartners(context As Entities)
        ' PartnerUID becomes the row key, so each new item needs its own id set before Add is
        ' called.
        Dim newPartners = _newPartners.Select(Function(x) New Kundenprojektpartner With { .AnsprechpartnerUID = x.ContactPersonUID,
                                                                                          .Funktion = x.Function,
                                                                                          .ProjektpartnerUID = x.PartnerUID,
                                                                                          .ProjektUID = x.ProjectUID,
                                                                                          .SortId = x.SortId
                                                                                         }).ToList

        context.KundenprojektpartnerSet.AddRange(newPartners)
    End Sub


End Class
End Namespace
