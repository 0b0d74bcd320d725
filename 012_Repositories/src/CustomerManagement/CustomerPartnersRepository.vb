' Keeps pending additions, edits and deletions of customer partners in memory and writes them to
' the Kundenpartner table through an Entity Framework context made by the supplied factory. Add,
' MarkAsChanged and Delete only fill three pending sets. GetPartner and GetCustomerPartners merge
' those sets with stored rows, so callers see unsaved work. SaveChanges opens one context, stages
' updates, deletes and inserts in that order, commits, and then empties the sets; ClearChanges
' discards them without writing.
Option Infer On
Option Strict Off

Imports System.Data
Imports System.Data.Entity
Imports System.Data.Entity.Core.Objects
Imports Lorvator.DataModels.HumanResources
Imports HumanResources.Extensions
Imports Models
Imports Models.CustomerManagement

Namespace CustomerManagement
    Partial Public Class CustomerPartnersRepository
        Implements ICustomerPartnersRepository
        ''' <summary>
        ''' A new context is made for each read or save and disposed right after, so no context or
        ''' tracked entity outlives a call.
        ''' </summary>
        Private _contextFactory As Func(Of Entities)

        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))

            _contextFactory = contextFactory
        End Sub

        ''' <summary>
        ''' New and changed items are matched by the sets' equality for CustomerPartner, while
        ''' deletions need only the id.
        ''' </summary>
        Private _changedPartners As New HashSet(Of CustomerPartner)
        Private _deletedPartners As New HashSet(Of Guid)
        Private _newPartners As New HashSet(Of CustomerPartner)
        Public Sub Add(partner As CustomerPartner) Implements ICustomerPartnersRepository.Add
            If partner IsNot Nothing Then
                If _newPartners.Contains(partner) Then Exit Sub

                _newPartners.Add(partner)
            End If
        End Sub
        Public Sub Delete(partner As CustomerPartner) Implements ICustomerPartnersRepository.Delete
            If partner IsNot Nothing Then
                ' A partner that was never saved is just dropped from the new set, so no delete is
                ' issued for a row that doesn't exist.
                If _newPartners.Contains(partner) Then
                    _newPartners.Remove(partner)
                Else
                    _deletedPartners.Add(partner.CustomerPartnerUID)
                End If
                ' Removing it from the changed set keeps a later update from targeting a deleted
                ' row.
                _changedPartners.Remove(partner)
            End If
        End Sub
        Public Sub MarkAsChanged(partner As CustomerPartner) Implements ICustomerPartnersRepository.MarkAsChanged
            If partner IsNot Nothing Then
                If _changedPartners.Contains(partner) Then Exit Sub

                _changedPartners.Add(partner)
            End If
        End Sub
        Public Function GetPartner(id As Guid) As CustomerPartner Implements ICustomerPartnersRepository.GetPartner
            ' Lookup order is pending new, then pending changed, then the store, so unsaved edits
            ' win over stored values; a pending deletion hides the stored row and yields Nothing.
            Dim result = _newPartners.Where(Function(x) x.CustomerPartnerUID = id).FirstOrDefault

            If result Is Nothing Then
                result = _changedPartners.Where(Function(x) x.CustomerPartnerUID = id).FirstOrDefault
            End If

            If result Is Nothing AndAlso Not _deletedPartners.Contains(id) Then
                Using context = _contextFactory.Invoke
                    result = GetPartners(context).Where(Function(x) x.CustomerPartnerUID = id).FirstOrDefault
                End Using
            End If

            Return result
        End Function
        Public Sub ClearChanges() Implements ICustomerPartnersRepository.ClearChanges
            _changedPartners.Clear()
            _deletedPartners.Clear()
            _newPartners.Clear()
        End Sub

        Public Sub SaveChanges() Implements ICustomerPartnersRepository.SaveChanges
            If _changedPartners.Count <> 0 OrElse
               _deletedPartners.Count <> 0 OrElse
               _newPartners.Count <> 0 Then
                Using Context = _contextFactory.Invoke
                    ' Opening the connection explicitly keeps it open across the staging queries
                    ' and the final commit, instead of Entity Framework opening and closing it per
                    ' operation.
                    Context.Database.Connection.Open()

                    SaveChanges(Context)

                    Context.SaveChanges()

                    ' The sets are cleared only after the commit succeeds; if Context.SaveChanges
                    ' throws, they stay so the save can be retried.
                    ClearChanges()
                End Using
            End If
        End Sub
        ''' <summary>
        ''' Stages the pending work on a caller's context without committing or clearing, so it can
        ''' join a larger save; the caller must then call SaveChanges on the context and
        ''' ClearChanges here.
        ''' </summary>
        Public Sub SaveChanges(context As Entities)
            If _changedPartners.Count > 0 Then SaveChangedPartners(context)
            If _deletedPartners.Count > 0 Then SaveDeletedPartners(context)
            If _newPartners.Count > 0 Then SaveNewPartners(context)
        End Sub
        Private Sub SaveNewPartners(context As Entities)
            Dim dtos = _newPartners.Select(Function(x) New Kundenpartner With {
                                               .Funktion = x.PartnerFunction,
                                               .GruppeUID = x.GroupUID,
                                               .GültigAb = x.ValidFrom,
                                               .GültigBis = x.ValidTo,
                                               .KategorieUID = x.CategoryUID,
                                               .KundeUID = x.CustomerUID,
                                               .Notiz = x.Note,
                                               .PartnerUID = x.PartnerUID,
                                               .SortId = x.SortId,
                                               .StatusUID = x.StateUID,
                                               .ZuweisungUID = x.CustomerPartnerUID})

            context.KundenpartnerSet.AddRange(dtos)
        End Sub

        ''' <summary>
        ''' The stored rows as CustomerPartner items; the query runs when the caller enumerates it.
        ''' </summary>
        Private Function GetPartners(context As Lorvator.DataModels.HumanResources.Entities) As IQueryable(Of CustomerPartner)
            ' The projection is part of the query, so the Where clauses added by GetPartner and
            ' GetCustomerPartners are translated to SQL.
            Return context.KundenpartnerSet.Select(Function(x) New CustomerPartner With {
                .PartnerFunction = x.Funktion,
                .GroupUID = x.GruppeUID,
                .ValidFrom = x.GültigAb,
                .ValidTo = x.GültigBis,
                .CategoryUID = x.KategorieUID,
                .CustomerUID = x.KundeUID,
                .Note = x.Notiz,
                .PartnerUID = x.PartnerUID,
                .StateUID = x.StatusUID,
                .CustomerPartnerUID = x.ZuweisungUID})
        End Function

        ''' <summary>
        ''' The stored partners of the customer less those pending a change or deletion, then the
        ''' pending new and changed ones.
        ''' </summary>
        Public Function GetCustomerPartners(customerId As Guid) As IEnumerable(Of CustomerPartner) Implements ICustomerPartnersRepository.GetCustomerPartners
            ' The ids are materialised into a list so the Contains below becomes an IN filter.
            ' Example: stored X and Y for the customer, Y changed, Z new; the query returns X,
            ' then Z and the edited Y are appended.
            Dim pendingIds = _changedPartners.Select(Function(x) x.CustomerPartnerUID).Union(_deletedPartners).ToList
            Using context = _contextFactory.Invoke
                Dim result = GetPartners(context).Where(Function(x) x.CustomerUID = customerId AndAlso Not pendingIds.Contains(x.CustomerPartnerUID)).ToList
                result.AddRange(_newPartners.Union(_changedPartners).Where(Function(x) x.CustomerUID = customerId))
                ' ToList has already run the query, so the list is complete before the context is
                ' disposed.
                Return result
            End Using
        End Function
        Private Sub SaveDeletedPartners(context As Entities)
            ' Ids with no stored row are not found and are skipped.
            Dim partners = context.KundenpartnerSet.Where(Function(x) _deletedPartners.Contains(x.ZuweisungUID)).
                ToList

            context.KundenpartnerSet.RemoveRange(partners)
        End Sub
        Private Sub SaveChangedPartners(context As Entities)
            ' New partners are excluded because SaveNewPartners inserts their current values, and
            ' deleted ids are excluded as well. Example: changed {A, B}, new {B}, deleted id of C
            ' leaves only A to update.
            Dim partners = _changedPartners.Except(_newPartners).
                Where(Function(x) Not _deletedPartners.Contains(x.CustomerPartnerUID)).
                ToList

            Dim ids = partners.Select(Function(x) x.CustomerPartnerUID)
            Dim dtos = context.KundenpartnerSet.Where(Function(x) ids.Contains(x.ZuweisungUID)).
                ToDictionary(Function(x) x.ZuweisungUID)

            Dim dto As Kundenpartner = Nothing
            For Each partner In partners
                ' A changed partner without a stored row is skipped without error, and KundeUID is
                ' not rewritten.
                If dtos.TryGetValue(partner.CustomerPartnerUID, dto) Then
                    dto.Funktion = partner.PartnerFunction
                    dto.GruppeUID = partner.GroupUID
                    dto.GültigAb = partner.ValidFrom
                    dto.GültigBis = partner.ValidTo
                    dto.KategorieUID = partner.CategoryUID
                    dto.Notiz = partner.Note
                    dto.PartnerUID = partner.PartnerUID
                    dto.SortId = partner.SortId
                    dto.StatusUID = partner.StateUID
                End If
            Next
        End Sub
    End Class
End Namespace
