' Reads reserved resources as flat ReservedResources items joined with their reservation,
' customer, resource and resource type, and never writes. Each public call opens its own context
' from the factory and builds the query through GetReservations. It then runs that query before
' the context is disposed, so callers get finished objects rather than a live query.
Imports Lorvator.DataModels.HumanResources
Imports Models.Infoboard
Imports Models.Repositories

Namespace Infoboard
Partial Public Class ReservedResourcesRepository
    Implements IGenericReadOnlyRepository(Of ReservedResources, Guid)

    Private _contextFactory As Func(Of Entities)

    ''' <summary>
    ''' A missing factory fails here, at construction, rather than on the first read.
    ''' </summary>
    Public Sub New(contextFactory As Func(Of Entities))
        If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
        _contextFactory = contextFactory
    End Sub

    Public Function GetItem(id As Guid) As ReservedResources Implements IGenericReadOnlyRepository(Of ReservedResources, Guid).GetItem
        Using entities = _contextFactory.Invoke
            ' FirstOrDefault runs the query inside the Using block and returns Nothing when no row
            ' has this id.
            Return GetReservations(entities).FirstOrDefault(Function(x) x.ReservedResourceUID = id)
        End Using
    End Function

    Public Function GetItems(query As IQuery(Of ReservedResources)) As IEnumerable(Of ReservedResources) Implements IGenericReadOnlyRepository(Of ReservedResources, Guid).GetItems
        If query Is Nothing Then Throw New ArgumentNullException(NameOf(query))

        Using entities = _contextFactory.Invoke
            ' ToList runs the filtered query while the context is still open; returning the
            ' deferred query would make enumeration fail after disposal.
            Return GetReservations(entities).Where(query.AsExpression).ToList
        End Using
    End Function

    ''' <summary>
    ''' The reserved resources with their reservation, customer and resource type; the query runs
    ''' when the caller enumerates it.
    ''' </summary>
    Private Shared Function GetReservations(context As Entities) As IQueryable(Of ReservedResources)
        ' A resource without a type gets color 0 through the If, rather than a missing value;
        ' ResourceTypeName has no such guard.
        Return context.ReservierteRessourcenSet.Select(Function(x) New ReservedResources With {
            .ReservedResourceUID = x.EntleihungsUID, .ReservationUID = x.ReservierungUID, .ReservationNote = x.Reservierungen.Notiz,
            .CustomerUID = x.Reservierungen.KundeUID, .CustomerCompanyName = x.Reservierungen.Kunden.Firma,
            .CustomerName = x.Reservierungen.Kunden.Name, .CustomerTelefone = x.Reservierungen.Kunden.Telefon1,
            .BusinessUID = x.Reservierungen.BetriebUID, .DepartmentUID = x.Reservierungen.AbteilungUID,
            .CheckIn = x.Reservierungen.CheckIn, .CheckOut = x.Reservierungen.CheckOut, .IsDeleted = x.Reservierungen.Storniert,
            .From = x.Reservierungen.Start, .Until = x.Reservierungen.Ende, .Guests = x.Reservierungen.AnzahlPersonen,
            .NoShow = x.Reservierungen.NoShow, .Title = x.Reservierungen.Bezeichnung,
            .ResourceUID = x.RessourceUID, .ResourceColor = x.Ressourcen.Farbe, .ResourceName = x.Ressourcen.Bezeichnung,
            .ResourceTypeUID = x.Ressourcen.TypUID, .ResourceTypeColor = If(x.Ressourcen.RessourceTypen Is Nothing, 0, x.Ressourcen.RessourceTypen.Farbe),
            .ResourceTypeName = x.Ressourcen.RessourceTypen.Bezeichnung})
    End Function
End Class

End Namespace
