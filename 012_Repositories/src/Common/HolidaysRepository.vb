' Reads active holiday assignments, joined with their holiday records, from a data context and
' returns them for a date range. Each interface method creates its own context from the injected
' factory and disposes it before returning, so every result is a materialized list or dictionary.
' An assignment whose business ID is Guid.Empty applies to all businesses. The employment query
' includes such rows directly, and the per-business query copies their dates into each requested
' business. The per-business query also splits dates into two groups, and IsSpecialHoliday decides
' which group each date goes to.
Imports Models.Common
Imports Lorvator.DataModels.HumanResources
Imports Models.Holidays
Imports System.Linq.Expressions

Namespace Common

    <RepositoryComponent>
    Public Class HolidaysRepository
        Implements IHolidaysRepository

        ''' <summary>
        ''' Called once per query, so no context outlives a single method call.
        ''' </summary>
        Private _contextFactory As Func(Of Entities)

        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
            _contextFactory = contextFactory
        End Sub

        ''' <summary>
        ''' Matches only the given business IDs, so rows assigned to Guid.Empty come back only if
        ''' Guid.Empty is itself in businesses. Both interval bounds are inclusive.
        ''' </summary>
        Public Function GetHolidays(businesses As IEnumerable(Of Guid), intervalStart As Date, intervalEnd As Date) As IList(Of Holiday) Implements IHolidaysRepository.GetHolidays

            Dim holidays As IList(Of Holiday)

            ' ToList runs inside the Using block, so the query executes before the context is
            ' disposed.
            Using context As Entities = _contextFactory.Invoke()
                context.SetAsReadOnly()

                holidays = (From x In context.FST_FeiertageZuordnungenSet
                            Join y In context.FST_FeiertageSet
                            On x.FeiertagUID Equals y.FeiertagUID
                            Where businesses.Contains(x.BetriebUID) AndAlso
                                  x.Aktiv AndAlso
                                  y.Datum >= intervalStart AndAlso
                                  y.Datum <= intervalEnd
                            Select New Holiday With {.BusinessUID = x.BetriebUID,
                                                     .Color = y.Farbe,
                                                     .Day = y.Datum,
                                                     .HolidayUID = y.FeiertagUID,
                                                     .Name = y.Bezeichnung}).ToList()
            End Using

            Return holidays
        End Function

        Public Function GetEmploymentHolidays(employmentUID As Guid, intervalStart As Date, intervalEnd As Date) As IEnumerable(Of Holiday) Implements IHolidaysRepository.GetEmploymentHolidays

            Using context As Entities = _contextFactory.Invoke()
                context.SetAsReadOnly()
                ' Opening the connection by hand keeps one connection open for both queries of the
                ' overload below, instead of reopening it per query.
                context.Database.Connection.Open()
                ' Returning inside Using is safe here because the overload below returns an
                ' already-built list, not a deferred query.
                Return GetEmploymentHolidays(context, employmentUID, intervalStart, intervalEnd)
            End Using

        End Function

        ''' <summary>
        ''' Uses a context owned by the caller and does not dispose it. The result covers the
        ''' employment's home business plus all Guid.Empty assignments.
        ''' </summary>
        Public Function GetEmploymentHolidays(context As Entities, employmentUID As Guid, intervalStart As Date, intervalEnd As Date) As IEnumerable(Of Holiday)

            ' If no employment matches, FirstOrDefault yields Guid.Empty, and the query then
            ' returns only the Guid.Empty-assigned holidays.
            Dim businessUID As Guid = (From x In context.ADR_BeschäftigungenSet Where x.BeschäftigungUID = employmentUID Select x.StammbetriebUID).FirstOrDefault()

            Return (From x In context.FST_FeiertageZuordnungenSet
                    Join y In context.FST_FeiertageSet
                    On x.FeiertagUID Equals y.FeiertagUID
                    Where (x.BetriebUID = businessUID OrElse x.BetriebUID = Guid.Empty) AndAlso
                          x.Aktiv AndAlso
                          y.Datum >= intervalStart AndAlso
                          y.Datum <= intervalEnd
                    Select New Holiday With {
                        .BusinessUID = x.BetriebUID,
                        .Color = y.Farbe,
                        .Day = y.Datum,
                        .HolidayUID = y.FeiertagUID,
                        .Name = y.Bezeichnung
                        }).ToList()
        End Function

        ''' <summary>
        ''' Returns dates only, keyed by business, in two dictionaries: Holidays2 for dates
        ''' IsSpecialHoliday accepts and Holidays1 for the rest. A requested business with no
        ''' holidays has no key at all.
        ''' </summary>
        Public Function GetHolidaysByBusiness(businesses As IEnumerable(Of Guid), startDate As Date, endDate As Date) As HolidaysResult Implements IHolidaysRepository.GetHolidaysByBusiness

            Using context As Entities = _contextFactory.Invoke()
                context.SetAsReadOnly()
                context.Database.Connection.Open()

                ' A null argument becomes an empty list, so only Guid.Empty rows are fetched.
                ' Those rows are then dropped below, which leaves both dictionaries empty.
                Dim businessList As IEnumerable(Of Guid) = If(businesses, New Guid() {})

                Dim holidays = (From x In context.FST_FeiertageZuordnungenSet
                                Join y In context.FST_FeiertageSet
                                On x.FeiertagUID Equals y.FeiertagUID
                                Where (x.BetriebUID = Guid.Empty OrElse businessList.Contains(x.BetriebUID)) AndAlso
                                      x.Aktiv AndAlso
                                      y.Datum >= startDate AndAlso
                                      y.Datum <= endDate
                                Select BetriebUID = x.BetriebUID, Datum = y.Datum).ToList()

                Dim holidaysResult As Dictionary(Of Guid, HashSet(Of Date)) = New Dictionary(Of Guid, HashSet(Of Date))()
                Dim holidays2Result As Dictionary(Of Guid, HashSet(Of Date)) = New Dictionary(Of Guid, HashSet(Of Date))()

                ' HashSet keeps each date once per business, even when the same date appears in
                ' several assignments.
                For i As Integer = 0 To holidays.Count - 1

                    If IsSpecialHoliday(holidays(i).Datum) Then

                        If Not holidays2Result.ContainsKey(holidays(i).BetriebUID) Then
                            holidays2Result.Add(holidays(i).BetriebUID, New HashSet(Of Date)())
                        End If

                        holidays2Result(holidays(i).BetriebUID).Add(holidays(i).Datum)
                    Else

                        If Not holidaysResult.ContainsKey(holidays(i).BetriebUID) Then
                            holidaysResult.Add(holidays(i).BetriebUID, New HashSet(Of Date)())
                        End If

                        holidaysResult(holidays(i).BetriebUID).Add(holidays(i).Datum)
                    End If
                Next

                'Wenn Feiertage nicht auf Betriebe(n) sondern auf ganz Österreich zugeordnet
                'wurden, so müssen sie bei den einzelnen Betrieben hinzugefügt werden
                If holidaysResult.ContainsKey(Guid.Empty) Then

                    ' Worked example: businesses {A, B}, Guid.Empty has {d1}, A has {d2}. After
                    ' the loop A holds {d1, d2}, B holds {d1}, and the Guid.Empty key is removed.
                    Dim h As HashSet(Of Date) = holidaysResult(Guid.Empty)

                    ' The requested businesses are enumerated instead of the live Keys collection,
                    ' because entries are added or reassigned inside the loop, and changing a
                    ' Dictionary while enumerating its Keys collection throws in .NET Framework.
                    For Each betriebUID As Guid In businessList.Distinct()

                        If betriebUID <> Guid.Empty Then
                            If holidaysResult.ContainsKey(betriebUID) Then
                                holidaysResult(betriebUID) = New HashSet(Of Date)(holidaysResult(betriebUID).Union(h))
                            Else
                                ' The set is copied, so each business gets its own set rather than
                                ' sharing h with the others.
                                holidaysResult(betriebUID) = New HashSet(Of Date)(h)
                            End If
                        End If
                    Next

                    ' Removed so callers see only real business IDs, with the shared dates already
                    ' merged into each one.
                    holidaysResult.Remove(Guid.Empty)
                End If

                ' Same merge for the special-holiday group, kept separate so each date stays in
                ' the group chosen above.
                If holidays2Result.ContainsKey(Guid.Empty) Then
                    Dim h As HashSet(Of Date) = holidays2Result(Guid.Empty)

                    For Each betriebUID As Guid In businessList.Distinct()

                        If betriebUID <> Guid.Empty Then
                            If holidays2Result.ContainsKey(betriebUID) Then
                                holidays2Result(betriebUID) = New HashSet(Of Date)(holidays2Result(betriebUID).Union(h))
                            Else
                                holidays2Result(betriebUID) = New HashSet(Of Date)(h)
                            End If
                        End If
                    Next

                    holidays2Result.Remove(Guid.Empty)
                End If

                Return New HolidaysResult With {
                    .Holidays1 = holidaysResult,
                    .Holidays2 = holidays2Result
                }
            End Using
        End Function

        ''' <summary>
        ''' Compares only month and day, so it matches these dates in any year and ignores the time
        ''' of day.
        ''' </summary>
        Private Function IsSpecialHoliday(day As Date) As Boolean
            Return (day.Month = 12 AndAlso (day.Day = 24 OrElse day.Day = 25 OrElse day.Day = 26)) OrElse  'Weihnachten
                   (day.Month = 5 AndAlso day.Day = 1) 'Tag der Arbeit
        End Function

    End Class

End Namespace
