' Loads the holiday dates assigned to businesses within a date range and splits them, per
' business, into regular and special holidays. One query joins active assignments to their
' holidays and keeps those for the requested businesses or for Guid.Empty, the key for holidays of
' all businesses. Each date is then sorted by IsSpecialHoliday into one of two dictionaries keyed
' by business, and the Guid.Empty set is merged into every requested business before that key is
' removed. A new context is created from the injected factory on each call and disposed when the
' call ends.
Imports Lorvator.DataModels.HumanResources
Imports HumanResourcesEnums
Imports Models


Namespace Holidays
Public Class HolidaysRepository
    Implements Models.HolidaysRepository.IHolidaysRepository

    Private _contextFactory As Func(Of Entities)

    Public Sub New(ContextFactory As Func(Of Entities))
        If ContextFactory Is Nothing Then Throw New NullReferenceException

        _contextFactory = ContextFactory
    End Sub

    ''' <summary>
    ''' Liefert je Betrieb die Feiertage im Zeitraum, getrennt nach übrigen Feiertagen (Holidays1)
    ''' und besonderen Feiertagen (Holidays2).
    ''' </summary>
    Public Function GetHolidaysByFactory(factories As IEnumerable(Of Guid), startDate As DateTime, endDate As DateTime) As Models.Holidays.HolidaysResult Implements Models.HolidaysRepository.IHolidaysRepository.GetHolidaysByFactory
        Using context = _contextFactory.Invoke
            context.SetAsReadOnly
            'Verbindung sofort öffnen / kein Lazy loading
            context.Database.Connection.Open()

            Dim factoriesLocal As IEnumerable(Of Guid) = factories
            ' A Nothing argument is treated as an empty list, so only Guid.Empty assignments
            ' match, the merge loops do nothing and both dictionaries come back empty once the
            ' Guid.Empty key is removed.
            If factoriesLocal Is Nothing Then factoriesLocal = New Guid() {}

            ' Both date bounds are inclusive, and ToList runs the query once while the opened
            ' connection is still available.
            Dim result = (From holidayAssociation In context.FST_FeiertageZuordnungenSet
                          Join holiday In context.FST_FeiertageSet On holidayAssociation.FeiertagUID Equals holiday.FeiertagUID
                          Where (holidayAssociation.BetriebUID = Guid.Empty _
                                OrElse factoriesLocal.Contains(holidayAssociation.BetriebUID)) _
                           AndAlso holidayAssociation.Aktiv _
                           AndAlso holiday.Datum >= startDate AndAlso holiday.Datum <= endDate
                          Select New With {holidayAssociation.BetriebUID, holiday.Datum}).ToList
            'Für alle Unternehmen
            Dim regularHolidays = New Dictionary(Of Guid, HashSet(Of DateTime))
            Dim specialHolidays = New Dictionary(Of Guid, HashSet(Of DateTime))

            For i = 0 To result.Count - 1
                ' Each row lands in exactly one of the two dictionaries, and the HashSet drops a
                ' date that appears twice for the same business, for example through two holiday
                ' rows on one day.
                If IsSpecialHoliday(result(i).Datum) Then
                    If Not specialHolidays.ContainsKey(result(i).BetriebUID) Then
                        specialHolidays.Add(result(i).BetriebUID, New HashSet(Of Date))
                    End If
                    specialHolidays(result(i).BetriebUID).Add(result(i).Datum)
                Else
                    If Not regularHolidays.ContainsKey(result(i).BetriebUID) Then
                        regularHolidays.Add(result(i).BetriebUID, New HashSet(Of Date))
                    End If
                    regularHolidays(result(i).BetriebUID).Add(result(i).Datum)
                End If
            Next

            'Feiertage aller Unternehmen einem Unternehmensfeiertag zuordnen
            If regularHolidays.ContainsKey(Guid.Empty) Then
                Dim holidaysAll = regularHolidays(Guid.Empty)
                ' The requested businesses are looped over, not the live keys: a business without
                ' holidays of its own has no key yet, and assigning regularHolidays(key) changes the
                ' dictionary.
                For Each key In factoriesLocal.Distinct()
                    If key = Guid.Empty Then Continue For
                    ' A new set is built so each business owns its own copy. For example, if
                    ' business A has {3 Oct} and Guid.Empty has {1 Jan}, A becomes {3 Oct, 1 Jan},
                    ' and a requested business B without its own rows gets a fresh {1 Jan}.
                    regularHolidays(key) = New HashSet(Of Date)(If(regularHolidays.ContainsKey(key), regularHolidays(key).Union(holidaysAll), holidaysAll))
                Next
                ' After removal the keys are only requested businesses with at least one date,
                ' because the query admits no other business IDs.
                regularHolidays.Remove(Guid.Empty)
            End If
            If specialHolidays.ContainsKey(Guid.Empty) Then
                Dim holidaysAll = specialHolidays(Guid.Empty)
                For Each key In factoriesLocal.Distinct()
                    If key = Guid.Empty Then Continue For
                    ' This applies the same merge as for regular holidays, so all-business special
                    ' days reach every requested business.
                    specialHolidays(key) = New HashSet(Of Date)(If(specialHolidays.ContainsKey(key), specialHolidays(key).Union(holidaysAll), holidaysAll))
                Next
                specialHolidays.Remove(Guid.Empty)
            End If

            Return New Models.Holidays.HolidaysResult With {
               .Holidays1 = regularHolidays,
               .Holidays2 = specialHolidays
            }
        End Using
    End Function


    ''' <summary>
    ''' Compares only month and day, in any year: 24, 25 and 26 December and 1 May count as special,
    ''' so 2024-12-25 is special and 2024-12-27 is regular.
    ''' </summary>
    Private Shared Function IsSpecialHoliday(day As Date) As Boolean
        'Heilig Abend und Weihnachtsfeiertage
        If day.Month = 12 AndAlso
           (day.Day = 24 OrElse day.Day = 25 OrElse day.Day = 26) Then
            Return True
            'Tag der Arbeit
        ElseIf day.Month = 5 AndAlso day.Day = 1 Then
            Return True
        Else
            Return False
        End If
    End Function

End Class
End Namespace
