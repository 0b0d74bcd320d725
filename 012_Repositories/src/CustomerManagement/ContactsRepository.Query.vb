Imports Lorvator.DataModels.HumanResources
Imports Models.CustomerManagement

Namespace CustomerManagement
    Partial Public Class ContactsRepository

        ''' <summary>
        ''' All stored contacts as models, the reverse of the mapping SaveNewContacts writes.
        ''' </summary>
        Private Shared Function GetContacts(context As Entities) As IQueryable(Of Contact)
            ' The projection stays an IQueryable, so callers can add Where or order clauses that
            ' run in the same database query. Nothing is read until the result is enumerated,
            ' which must happen while the context is open. BetriebUID fills AddressUID.
            Return context.AnsprechpartnerSet.Select(Function(x) New Contact With {
                .ContactUID = x.AnsprechpartnerUID,
                .AddressUID = x.BetriebUID,
                .Function = x.Funktion,
                .Birthday = x.Geburtstag,
                .ValidFrom = x.GültigAb,
                .ValidTo = x.GültigBis,
                .CustomerUID = x.KundeUID,
                .Lastname = x.Nachname,
                .Note = x.Notiz,
                .City = x.Ort,
                .Postcode = x.PLZ,
                .Nickname = x.Rufname,
                .SortId = x.SortId,
                .StateUID = x.StatusUID,
                .Street = x.Straße,
                .Firstname = x.Vorname})
        End Function

    End Class
End Namespace
