' Queues added, changed and deleted AnualData records in memory and writes them to the database as
' ADR_Beschäftigungsjahresdaten rows in one save. The parameterless SaveChanges opens a fresh
' context, applies pending updates, then deletes, then inserts, commits, and only then empties the
' queues. The read methods layer pending added and changed records over database rows, so callers
' see unsaved edits. Every public operation gets its own short-lived context from the injected
' factory.
Imports System.Data.Entity
Imports Models
Imports Lorvator.DataModels.HumanResources
Imports Models.EmployeesAdministration.Employment

Namespace EmployeesAdministration.Employment
    Public Class AnualDataRepository
        Implements IAnualDataRepository

        ''' <summary>
        ''' The factory is invoked once per save or query and each context is disposed afterwards,
        ''' so it must return a new Entities instance on every call.
        ''' </summary>
        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))

            _contextFactory = contextFactory
        End Sub
        Private ReadOnly _contextFactory As Func(Of Entities)

        ' Implementation

        Private ReadOnly _changed As New HashSet(Of AnualData)
        ''' <summary>
        ''' Deletes are stored by their (EmploymentUID, Year) key rather than by object, so deleting
        ''' two instances with the same key queues only one delete.
        ''' </summary>
        Private ReadOnly _deleted As New HashSet(Of (EmploymentUID As Guid, Year As Integer))
        Private ReadOnly _added As New HashSet(Of AnualData)

        Public Sub Add(anualData As AnualData) Implements IAnualDataRepository.Add

            If anualData Is Nothing Then Return
            If _added.Contains(anualData) Then Return

            _added.Add(anualData)
        End Sub

        Public Sub Delete(anualData As AnualData) Implements IAnualDataRepository.Delete
            If anualData Is Nothing Then Return

            ' A record that was only queued for insert is dropped from the queue, so it never
            ' reaches the database and no delete is issued for it.
            If _added.Contains(anualData) Then
                _added.Remove(anualData)
            Else
                _deleted.Add((anualData.EmploymentUID, anualData.Year))
            End If

            ' Clearing any pending update keeps SaveChanges from editing a row that is being
            ' deleted.
            _changed.Remove(anualData)
        End Sub

        Public Sub MarkAsChanged(anualData As AnualData) Implements IAnualDataRepository.MarkAsChanged
            If anualData Is Nothing Then Return
            If _changed.Contains(anualData) Then Return

            _changed.Add(anualData)
        End Sub

        ''' <summary>
        ''' Discards all pending work without touching the database.
        ''' </summary>
        Public Sub ClearChanges() Implements IAnualDataRepository.ClearChanges
            _added.Clear()
            _changed.Clear()
            _deleted.Clear()
        End Sub

        Public Sub SaveChanges() Implements IAnualDataRepository.SaveChanges
            Using context = _contextFactory.Invoke()
                ' Opening the connection explicitly keeps one connection open for all the queries
                ' and the commit inside this context.
                context.Database.Connection.Open()

                SaveChanges(context)

                context.SaveChanges()
                ' Runs only after context.SaveChanges succeeds; if the commit throws, the queues
                ' stay intact so the save can be retried.
                ClearChanges()
            End Using
        End Sub

        ''' <summary>
        ''' Applies the queues to a caller-supplied context without committing or clearing them, so
        ''' the caller can save them together with other work. Order is updates, deletes, inserts.
        ''' </summary>
        Public Sub SaveChanges(context As Entities)
            If _changed.Count > 0 Then SaveChangedAnualDatas(context)
            If _deleted.Count > 0 Then SaveDeletedAnualDatas(context)
            If _added.Count > 0 Then SaveNewAnualDatas(context)
        End Sub

        Private Sub SaveChangedAnualDatas(context As Entities)
            Dim d = From x In _changed Select $"{x.EmploymentUID}|{x.Year}"

            ' AsEnumerable loads the whole table and matches keys in memory. For a record with
            ' year 2022 the key is "<EmploymentUID>|2022". ToDictionary throws if two rows share a
            ' key.
            Dim dbChanges As Dictionary(Of String, ADR_Beschäftigungsjahresdaten) = (From x In context.ADR_BeschäftigungsjahresdatenSet.AsEnumerable()
                                                                                     Select x, key = $"{x.BeschäftigungUID}|{x.Jahr}"
                                                                                     Where d.Contains(key)
                                                                                     Select db = x, key).ToDictionary(Function(x) x.key, Function(x) x.db)
            Dim dbChange As ADR_Beschäftigungsjahresdaten = Nothing

            For Each x In _changed
                Dim k = $"{x.EmploymentUID}|{x.Year}"

                ' Changed records with no matching row are skipped silently. Matched rows are
                ' tracked entities, so the new values are written when the context saves.
                If dbChanges.TryGetValue(k, dbChange) Then
                    dbChange.AnzahlUrlaubstage = x.AnualHolidays
                    dbChange.Resturlaub = x.ResidualHolidays
                    dbChange.Verfallen = x.ExpiredHolidays
                    dbChange.StundenProUrlaubstag = x.HoursPerHoliday
                    dbChange.UrlaubsAusgleich = x.HolidayCompensation
                    dbChange.UrlaubsTyp = CInt(x.HolidayCalculationBase)
                    dbChange.VollerMonatAbTage = x.FullMonthFromDays
                    dbChange.Genommen = x.TakenHolidaysPreviousEmployment
                    dbChange.StundenPauschal = x.FlatHours
                    dbChange.ZusätzlicherUrlaubAlter1 = x.AdditionalHolidaysAge1
                    dbChange.ZusätzlicherUrlaubAlter2 = x.AdditionalHolidaysAge2
                    dbChange.ZusätzlicherUrlaubGdB = x.AdditionalHolidaysDegreeOfDisability
                End If
            Next
        End Sub

        Private Sub SaveDeletedAnualDatas(context As Entities)
            ' Builds stub entities that carry only the employment id and year, so rows can be
            ' deleted without loading them first.
            Dim del = From x In _deleted Select New ADR_Beschäftigungsjahresdaten With {.BeschäftigungUID = x.EmploymentUID, .Jahr = x.Year}

            For Each item In del
                ' Setting the state attaches each stub as Deleted, and the context then issues a
                ' DELETE for it on save.
                context.Entry(item).State = EntityState.Deleted
            Next
        End Sub

        Private Sub SaveNewAnualDatas(context As Entities)
            Dim add = From y In _added
                      Select New ADR_Beschäftigungsjahresdaten _
                      With {.BeschäftigungUID = y.EmploymentUID,
                      .Jahr = y.Year,
                      .AnzahlUrlaubstage = y.AnualHolidays,
                      .Resturlaub = y.ResidualHolidays,
                      .Verfallen = y.ExpiredHolidays,
                      .StundenProUrlaubstag = y.HoursPerHoliday,
                      .UrlaubsAusgleich = y.HolidayCompensation,
                      .UrlaubsTyp = y.HolidayCalculationBase,
                      .VollerMonatAbTage = y.FullMonthFromDays,
                      .Genommen = y.TakenHolidaysPreviousEmployment,
                      .StundenPauschal = y.FlatHours,
                      .ZusätzlicherUrlaubAlter1 = y.AdditionalHolidaysAge1,
                      .ZusätzlicherUrlaubAlter2 = y.AdditionalHolidaysAge2,
                      .ZusätzlicherUrlaubGdB = y.AdditionalHolidaysDegreeOfDisability _
                      }

            ' The rows are only staged here; the INSERT happens when the context saves.
            context.ADR_BeschäftigungsjahresdatenSet.AddRange(add)
        End Sub

        ' Abfragen

        Public Function GetAnualData(employmentUID As Guid, year As Integer) As AnualData Implements IAnualDataRepository.GetAnualData
            ' Pending records are checked first so unsaved edits win over the stored row. Nothing
            ' is returned when neither the queues nor the database has a match.
            Dim first = (From x In _changed.Union(_added)
                         Where x.EmploymentUID = employmentUID And x.Year = year).FirstOrDefault

            If first Is Nothing Then
                Using context = _contextFactory.Invoke().SetAsReadOnly()
                    first = GetAnualDatas(context).FirstOrDefault(Function(x) x.EmploymentUID = employmentUID And x.Year = year)
                End Using
            End If

            Return first
        End Function

        Public Function GetEmploymentAnualDatas(employmentId As Guid) As List(Of AnualData) Implements IAnualDataRepository.GetEmploymentAnualDatas
            Using context = _contextFactory.Invoke().SetAsReadOnly()
                Dim e = From x In _changed.Union(_added) Where x.EmploymentUID = employmentId
                ' These are the years that have a pending version, and their database rows are
                ' left out below so each year appears once. Example: the database holds 2021 and
                ' 2022, 2022 is changed and 2023 is added; the result is 2021 from the database
                ' plus the pending 2022 and 2023.
                Dim y = e.Select(Function(x) x.Year).Distinct.ToList

                Return (From t In GetAnualDatas(context)
                        Where t.EmploymentUID = employmentId AndAlso Not y.Contains(t.Year)).ToList.Union(e).ToList
            End Using
        End Function

        Private Function GetAnualDatas(context As Entities) As IQueryable(Of AnualData)
            ' Returns an untranslated query, so the filters callers add are turned into SQL. It
            ' must be enumerated before the context is disposed, which both callers do inside
            ' their Using blocks.
            Return From t In context.ADR_BeschäftigungsjahresdatenSet
                   Select New AnualData With {.EmploymentUID = t.BeschäftigungUID,
                   .Year = t.Jahr,
                   .AnualHolidays = t.AnzahlUrlaubstage,
                   .ResidualHolidays = t.Resturlaub,
                   .ExpiredHolidays = t.Verfallen,
                   .HoursPerHoliday = t.StundenProUrlaubstag,
                   .HolidayCompensation = t.UrlaubsAusgleich,
                   .HolidayCalculationBase = t.UrlaubsTyp,
                   .FullMonthFromDays = t.VollerMonatAbTage,
                   .TakenHolidaysPreviousEmployment = t.Genommen,
                   .FlatHours = t.StundenPauschal,
                   .AdditionalHolidaysAge1 = t.ZusätzlicherUrlaubAlter1,
                   .AdditionalHolidaysAge2 = t.ZusätzlicherUrlaubAlter2,
                   .AdditionalHolidaysDegreeOfDisability = t.ZusätzlicherUrlaubGdB}
        End Function

    End Class

End Namespace
