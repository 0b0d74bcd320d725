Imports System.Data.Entity
Imports System.Linq.Expressions
Imports Lorvator.DataModels.HumanResources
Imports Models.LocationManagement

Namespace LocationManagement
    ''' <summary>
    ''' The locations (venues with address, contact, guests and validity) with their partner's name.
    ''' A location belongs to the branches and departments of the workplaces at it. Pending adds,
    ''' changes and deletes are written by SaveChanges.
    ''' </summary>
    <RepositoryComponent>
    Public Class LocationsRepository
        Inherits RowsRepositoryBase(Of Location, Locations)
        Implements ILocationsRepository

        ''' <summary>
        ''' The factory goes to RowsRepositoryBase, and the private GetLocations reads it back as
        ''' _contextFactory.
        ''' </summary>
        Public Sub New(contextFactory As Func(Of Entities))
            MyBase.New(contextFactory)
        End Sub

        ''' <summary>
        ''' Add, Delete, MarkAsChanged and ClearChanges only forward to RowsRepositoryBase, each
        ''' bound to its ILocationsRepository member.
        ''' </summary>
        Public Overrides Sub Add(location As Location) Implements ILocationsRepository.Add
            MyBase.Add(location)
        End Sub

        Public Overrides Sub Delete(location As Location) Implements ILocationsRepository.Delete
            MyBase.Delete(location)
        End Sub

        Public Overrides Sub MarkAsChanged(location As Location) Implements ILocationsRepository.MarkAsChanged
            MyBase.MarkAsChanged(location)
        End Sub

        Public Overrides Sub ClearChanges() Implements ILocationsRepository.ClearChanges
            MyBase.ClearChanges()
        End Sub

        Public Function GetAllLocations() As IEnumerable(Of Location) Implements ILocationsRepository.GetAllLocations
            ' The set is passed through unfiltered and localQuery always returns True, so every
            ' stored row and every pending location is returned.
            Return GetLocations(Function(context, locations) locations, Function(x) True)
        End Function

        Public Function GetLocation(id As Guid) As Location Implements ILocationsRepository.GetLocation
            ' The id is tested both in the database and on the pending locations, so an edited
            ' copy replaces its stored row and an added location with that id is found. The result
            ' is Nothing when neither has it.
            Return GetLocations(Function(context, locations) locations.Where(Function(x) x.LocationUID = id), Function(x) x.LocationUID = id).FirstOrDefault()
        End Function

        ''' <summary>
        ''' Locations whose description and town hold the given texts and whose post code starts
        ''' with the given one (empty fields match all), valid today unless IgnoreValidTimeSpan, at
        ''' a workplace of the branches and departments unless their filter is ignored.
        ''' </summary>
        Public Function GetLocations(branches As IEnumerable(Of Guid), departments As IEnumerable(Of Guid), searchOptions As LocationSearchFields) As IEnumerable(Of Location) Implements ILocationsRepository.GetLocations
            ' Null fields become empty strings and all fields are trimmed, so a field of only
            ' spaces matches every location. For example, a town of " Ab " is searched as "Ab".
            Dim description = If(searchOptions.Description, "").Trim(), postCode = If(searchOptions.PostCode, "").Trim(), town = If(searchOptions.Town, "").Trim()
            ' Today is read once, so every row's validity is compared with the same date.
            Dim today = Date.Today
            ' Null lists become empty lists. If the branch filter is then not ignored, no stored
            ' location matches, and no exception is thrown. ToList also fixes the ids that
            ' Contains is tested against.
            branches = If(branches, {}).ToList()
            departments = If(departments, {}).ToList()
            ' Two filters are passed. The database one tests text, validity and workplaces. The
            ' local one is used for pending locations and tests only the three text fields, using
            ' ordinal case-sensitive Contains and StartsWith. So a pending location is returned
            ' whatever its validity and branches.
            Return GetLocations(
                Function(context, locations) locations.Where(Function(x) (description = "" OrElse x.Bezeichnung.IndexOf(description) >= 0) AndAlso
                    (postCode = "" OrElse x.PLZ.StartsWith(postCode)) AndAlso (town = "" OrElse x.Ort.IndexOf(town) >= 0) AndAlso
                    (searchOptions.IgnoreValidTimeSpan OrElse ((x.GültigAb Is Nothing OrElse x.GültigAb <= today) AndAlso (x.GültigBis Is Nothing OrElse x.GültigBis >= today))) AndAlso
                    (searchOptions.IgnoreBranchFilter OrElse x.FST_Arbeitsplätze.Any(Function(w) branches.Contains(w.BetriebUID))) AndAlso
                    (searchOptions.IgnoreDepartmentFilter OrElse x.FST_Arbeitsplätze.Any(Function(w) departments.Contains(w.AbteilungUID)))),
                Function(x) (description = "" OrElse If(x.Description, "").Contains(description)) AndAlso (postCode = "" OrElse If(x.PostCode, "").StartsWith(postCode)) AndAlso
                    (town = "" OrElse If(x.Town, "").Contains(town)))
        End Function

        ''' <summary>
        ''' The stored locations that the filter keeps, the pending ones in place of their rows, and
        ''' the added ones that localQuery keeps.
        ''' </summary>
        Private Function GetLocations(filter As Func(Of Entities, IQueryable(Of Locations), IQueryable(Of Locations)), localQuery As Func(Of Location, Boolean)) As List(Of Location)
            Using context = _contextFactory()
                context.SetAsReadOnly()
                ' ToList runs the query before the context is disposed. Partner is read by a
                ' subquery per row and is Nothing when PartnerUID matches no customer row.
                Dim result = (From x In filter(context, context.LocationsSet)
                              Select New Location With {
                                  .LocationUID = x.LocationUID, .Description = x.Bezeichnung, .Acronym = x.Kürzel, .SortId = x.SortId, .Color = x.Farbe,
                                  .Street = x.Strasse, .PostCode = x.PLZ, .Town = x.Ort, .MaxGuests = x.MaximaleGäste, .ValidFrom = x.GültigAb, .ValidUntil = x.GültigBis,
                                  .ContactName = x.Ansprechpartner, .ContactTelephone = x.Telefon, .RemarkGuests = x.GästeHinweis, .RemarkEmployees = x.MitarbeiterHinweis,
                                  .Note = x.Notiz, .Latitude = x.Latitude, .Longitude = x.Longitude, .PartnerUID = x.PartnerUID, .Partner = context.KundenSet.Where(Function(k) k.KundeUID = x.PartnerUID).Select(Function(k) k.Bezeichnung).FirstOrDefault()}).ToList()
                ' Stored rows whose key GetPendingKeys returns are removed. A changed location
                ' therefore appears once, as the in-memory copy added on the next line.
                Dim pending = GetPendingKeys()
                result.RemoveAll(Function(x) pending.Contains(x.LocationUID))
                ' Changed and added locations are checked only against localQuery, never against
                ' the database filter.
                result.AddRange(_changed.Concat(_added).Where(localQuery))
                Return result
            End Using
        End Function

        ''' <summary>
        ''' Forwards to RowsRepositoryBase, bound to ILocationsRepository.SaveChanges.
        ''' </summary>
        Public Overrides Sub SaveChanges() Implements ILocationsRepository.SaveChanges
            MyBase.SaveChanges()
        End Sub

        Protected Overrides Function GetRows(context As Entities) As DbSet(Of Locations)
            Return context.LocationsSet
        End Function

        ''' <summary>
        ''' A model and its row share the same LocationUID key, which is how pending models are
        ''' matched to stored rows.
        ''' </summary>
        Protected Overrides Function GetKey(item As Location) As Guid
            Return item.LocationUID
        End Function

        Protected Overrides Function GetKey(row As Locations) As Guid
            Return row.LocationUID
        End Function

        ''' <summary>
        ''' The keys are captured in an expression, so many rows are selected by one Contains test
        ''' in a single query.
        ''' </summary>
        Protected Overrides Function HasKeyIn(keys As List(Of Guid)) As Expression(Of Func(Of Locations, Boolean))
            Return Function(x) keys.Contains(x.LocationUID)
        End Function

        ''' <summary>
        ''' Only the key is set here. The other columns are the ones CopyTo writes.
        ''' </summary>
        Protected Overrides Function NewRow(item As Location) As Locations
            Return New Locations With {.LocationUID = item.LocationUID}
        End Function

        ''' <summary>
        ''' CopyTo writes every editable column except LocationUID, so a row keeps its key. The
        ''' Partner name is not written, because it is read from the customer table.
        ''' </summary>
        Protected Overrides Sub CopyTo(location As Location, row As Locations)
            row.Bezeichnung = location.Description
            row.Kürzel = location.Acronym
            row.SortId = location.SortId
            row.Farbe = location.Color
            row.Strasse = location.Street
            row.PLZ = location.PostCode
            row.Ort = location.Town
            row.MaximaleGäste = location.MaxGuests
            row.GültigAb = location.ValidFrom
            row.GültigBis = location.ValidUntil
            row.Ansprechpartner = location.ContactName
            row.Telefon = location.ContactTelephone
            row.GästeHinweis = location.RemarkGuests
            row.MitarbeiterHinweis = location.RemarkEmployees
            row.Notiz = location.Note
            row.Latitude = location.Latitude
            row.Longitude = location.Longitude
            row.PartnerUID = location.PartnerUID
        End Sub
    End Class
End Namespace
