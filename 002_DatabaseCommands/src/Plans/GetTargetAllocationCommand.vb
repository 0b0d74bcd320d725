' Works out a business's staff requirements for one calendar day. The public entry point opens a
' read-only context with its connection held open and passes the time-stripped day to the
' same-named overload. The shared helpers read from that context: they count the business's active
' holidays on a date, collect the ids of timespans valid on it, sum the planned sales forecasts,
' and load day-info values. One check tests whether a requirement's dependent day-info value lies
' in its range. The last helper turns one requirement row into a day result, choosing between
' holiday, pre-holiday and weekday staffing.
Imports Lorvator.Base
Imports Lorvator.ExtensionMethods
Imports Lorvator.DataModels.HumanResources
Imports ViewModels.Plans.Commands

Namespace Plans
    Public Partial Class GetTargetAllocationCommand
        Implements ViewModels.Plans.Commands.IGetTargetAllocationCommand

        Private _contextFactory As Func(Of Entities)

        ''' <summary>
        ''' The factory is called once per GetTargetAllocation call, and each context it yields is
        ''' disposed at the end of that call.
        ''' </summary>
        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
            _contextFactory = contextFactory
        End Sub

        Public Function GetTargetAllocation(business As Guid,
                                            day As Date
                        ) As IList(Of ViewModels.Plans.Commands.DayTargetAllocation) _
                            Implements IGetTargetAllocationCommand.GetTargetAllocation
            ' An empty business id returns an empty array without creating a context, so callers
            ' get a fixed-size list rather than Nothing.
            If business = Guid.Empty Then Return {}
            Using context = _contextFactory.Invoke
                context.SetAsReadOnly
                ' Opening the connection by hand keeps it open for every query run inside the
                ' Using block, instead of Entity Framework opening and closing it around each
                ' query.
                context.Database.Connection.Open
                ' Day.Date strips the time of day so the equality tests on Datum columns in the
                ' helpers match rows stored at midnight.
                Return GetTargetAllocation(context, business, day.Date)
            End Using
        End Function

        ''' <summary>
        ''' Gets the count of holidays on the given day. This applies only to the business with the given id.
        ''' An business can have two or more holidays at the same day. This can lead to changes in the work force 
        ''' requirements.
        ''' </summary>
        Private Shared Function GetHolidaysCount(context As Entities,
                                                 business As Guid,
                                                 day As Date
                               ) As Integer
            ' Each active assignment joined to a holiday on the day counts once, so two active
            ' holidays on the same date give 2. A business with no active assignment gives 0.
            Return (From ass In context.FST_FeiertageZuordnungenSet
                               Join holiday In context.FST_FeiertageSet _
                                    On ass.FeiertagUID Equals holiday.FeiertagUID
                                Where ass.BetriebUID = business AndAlso
                                      ass.Aktiv AndAlso
                                      holiday.Datum = day
                            ).Count
        End Function

        Private Shared Function GetValidTimespans(context As Entities,
                                                  day As Date
                                ) As TimeSpanData
            ' A timespan is valid when Aktiv is positive and the day lies in its range, with both
            ' ends inclusive. A missing Start or Ende leaves that side open, so a span with
            ' neither is valid on every day.
            Dim valid = (From timespan In context.ZeiträumeSet
                            Where timespan.Aktiv > 0 AndAlso
                                  (Not timespan.Ende.HasValue OrElse timespan.Ende >= day) AndAlso
                                  (Not timespan.Start.HasValue OrElse timespan.Start <= day)
                            Select timespan.ZeitraumUID, timespan.KategorieUID, timespan.GruppeUID).ToList
            Dim validTimespanIds As New HashSet(Of Guid)
            Dim validCategoryIds As New HashSet(Of Guid)
            Dim validGroupIds As New HashSet(Of Guid)
            ' The hash sets drop duplicate ids. Spans without a category or group still add their
            ' own id but add nothing to that set.
            For Each span In valid
                validTimespanIds.Add(span.ZeitraumUID)
                If span.KategorieUID.HasValue
                    validCategoryIds.Add(span.KategorieUID.Value)
                End If
                If span.GruppeUID.HasValue
                    validGroupIds.Add(span.GruppeUID.Value)
                End If
            Next
            Return New TimeSpanData(validCategoryIds,
                                    validGroupIds,
                                    validTimespanIds)
        End Function

        Private Shared Function GetPlannedSales(context As Entities,
                                                business As Guid,
                                                day As Date
                                ) As Double
            ' A null Geplant value counts as 0.0, and a day with no forecast rows for the
            ' business's workplaces yields 0.
            Dim forecasts = (From sale In context.UmsatzVorcastsSet
                                Join workplace In context.FST_ArbeitsplätzeSet _
                                  On sale.ArbeitsplatzUID Equals workplace.ArbeitsplatzUID
                                Where workplace.BetriebUID = business AndAlso
                                      sale.Datum = day
                                Select If(sale.Geplant, 0.0)).ToList
            If forecasts.Count <> 0 Then
                Return forecasts.Sum
            End If
            Return 0
        End Function

        Private Shared Function GetDayInfo(context As Entities,
                                           business As Guid,
                                           day As Date
                                ) As Dictionary(Of Guid, Double)
            ' This query is not materialised, so the Contains below becomes a subquery and both
            ' run in one database round trip. Distinct stops a type assigned twice from being
            ' repeated.
            Dim childTypes = (From ass In context.FST_InfotypenZuordnungenSet
                                 Join type In context.FST_InfotypenSet On ass.InfotypUID Equals type.InfotypUID
                                 Where ass.BetriebUID = business AndAlso
                                      Not type.Storno
                              Select type.InfotypUID).Distinct
            ' The dictionary is keyed by info type, so two entries of the same type on one day
            ' make ToDictionary throw. A null Wert is stored as 0.0.
            Return (From info In context.Info_EinträgeSet
                            Where childTypes.Contains(info.InfotypUID) AndAlso
                                  info.Datum = day
                            Select info.InfotypUID, value = If(info.Wert, 0.0)).ToDictionary(Function(x) x.InfotypUID, Function(x) x.value)
        End Function

        ''' <summary>
        ''' A requirement without a dependent day-info type always passes. With one, the value must
        ''' exist and lie within TagesinfoVon..TagesinfoBis inclusive: with Von 10 and Bis 20, a
        ''' value of 15 passes. A missing entry fails even when the range includes 0.
        ''' </summary>
        Private Shared Function IsDayInfoOk(alloc As Sollbedarfe,
                                            infos As Dictionary(Of Guid, Double)
                            ) As Boolean
            Dim infoValue As Double = 0
            If alloc.AbhängigerTagesinfoTypUID.HasValue Then
                If infos.TryGetValue(alloc.AbhängigerTagesinfoTypUID.Value, infoValue) AndAlso
                   alloc.TagesinfoBis >= infoValue AndAlso
                   alloc.TagesinfoVon <= infoValue Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' The holiday rule takes precedence over the pre-holiday rule, which takes precedence over
        ''' the weekday columns. With AnFeiertagen = 1, VorFeiertagen = 1, holidays = 1 and
        ''' holidaysBefore = 2, the AnFeiertagen values are used. Each flag is honoured only when it
        ''' equals exactly 1.
        ''' </summary>
        Private Shared Function GetDayTargetAllocation(allocation As Sollbedarfe,
                                                       day As Date,
                                                       holidaysBefore As Integer,
                                                       holidays As Integer
                                        ) As ViewModels.Plans.Commands.DayTargetAllocation
            Dim amount As Integer = 0
            Dim startTime As TimeSpan?
            Dim endTime As TimeSpan?
            If allocation.AnFeiertagen = 1 AndAlso
                      holidays > 0 Then
                amount = allocation.AnFeiertagenMitarbeiter
                startTime = allocation.AnFeiertagenVon
                endTime = allocation.AnFeiertagenBis
            ElseIf allocation.VorFeiertagen = 1 AndAlso
                   holidaysBefore > 0 Then
                amount = allocation.VorFeiertagMitarbeiter
                startTime = allocation.VorFeiertageVon
                endTime = allocation.VorFeiertagBis
            Else
                ' The weekday of day selects the matching column set. A Saturday, for example,
                ' reads SaMitarbeiter, SaVon and SaBis. All seven days are covered, so this branch
                ' always assigns a value.
                Select Case day.DayOfWeek
                    Case DayOfWeek.Monday
                        amount = allocation.MoMitarbeiter
                        startTime = allocation.MoVon
                        endTime = allocation.MoBis
                    Case DayOfWeek.Tuesday
                        amount = allocation.DiMitarbeiter
                        startTime = allocation.DiVon
                        endTime = allocation.DiBis
                    Case DayOfWeek.Wednesday
                        amount = allocation.MiMitarbeiter
                        startTime = allocation.MiVon
                        endTime = allocation.MiBis
                    Case DayOfWeek.Thursday
                        amount = allocation.DoMitarbeiter
                        startTime = allocation.DoVon
                        endTime = allocation.DoBis
                    Case DayOfWeek.Friday
                        amount = allocation.FrMitarbeiter
                        startTime = allocation.FrVon
                        endTime = allocation.FrBis
                    Case DayOfWeek.Saturday
                        amount = allocation.SaMitarbeiter
                        startTime = allocation.SaVon
                        endTime = allocation.SaBis
                    Case DayOfWeek.Sunday
                        amount = allocation.SoMitarbeiter
                        startTime = allocation.SoVon
                        endTime = allocation.SoBis
                End Select
            End If
            ' Apart from the chosen amount and times, every field is copied unchanged from the
            ' requirement row.
            Return New ViewModels.Plans.Commands.DayTargetAllocation With {
                .Amount = amount,
                .ActivityId = allocation.TätigkeitUID,
                .DepartmentId = allocation.AbteilungUID,
                .EndTime = endTime,
                .Id = allocation.SollbedarfUID,
                .Name = allocation.Bezeichnung,
                .SortId = allocation.Sort,
                .StartTime = startTime,
                .WorkplaceId = allocation.ArbeitsplatzUID
            }
        End Function

        ''' <summary>
        ''' Bundles the id sets built by GetValidTimespans. The constructor stores the passed set
        ''' references, so later changes to those sets show through these fields.
        ''' </summary>
        Private Class TimeSpanData
            Public CategoryIds As HashSet(Of Guid)
            Public GroupIds As HashSet(Of Guid)
            Public SpanIds As HashSet(Of Guid)

            Public Sub New(categories As HashSet(Of Guid),
                           groups As HashSet(Of Guid),
                           spans As HashSet(Of Guid))
                Me.CategoryIds = categories
                Me.GroupIds = groups
                Me.SpanIds = spans
            End Sub
        End Class
    End Class

End Namespace
