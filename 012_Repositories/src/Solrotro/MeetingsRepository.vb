' Reads meetings from an Entity Framework context and turns them into Meeting models. Each public
' method creates a new context from the injected factory, disposes it when done, and passes a
' filter expression to the shared GetMeetings query. That query looks up each matching Termine
' row's category and maps its columns onto Meeting. The project methods mark the context read-only
' and materialize their results before it closes, while GetMeeting returns the first match or
' Nothing.
Imports Lorvator.DataModels.HumanResources
Imports Models.Solrotro
Imports ModifyMethods
Imports System.Data.Entity
Imports System.Linq.Expressions

Namespace Solrotro

    Public Class MeetingsRepository
        Implements IMeetingsRepository

        ''' <summary>
        ''' Invoked once per method call, so each call works on its own context and no context
        ''' outlives a single query.
        ''' </summary>
        Private _contextFactory As Func(Of Entities)

        Public Sub New(contextFactory As Func(Of Entities))
            ' Rejecting a missing factory here makes the failure happen at construction rather
            ' than on the first query.
            If contextFactory Is Nothing Then Throw New ArgumentNullException("contextFactory")
            _contextFactory = contextFactory
        End Sub


        Public Function GetMeeting(id As Guid) As Meeting Implements IMeetingsRepository.GetMeeting

            Using context = _contextFactory.Invoke
                ' FirstOrDefault runs the query while the context is still open and yields Nothing
                ' when no row has this id.
                Return GetMeetings(context, Function(x) x.TerminUID = id).FirstOrDefault
            End Using
        End Function

        Public Function GetEmploymentProjectMeetings(employmentUID As Guid,
                                                     customerProjectUID As Guid) As IEnumerable(Of Meeting) Implements IMeetingsRepository.GetEmploymentProjectMeetings

            Using context = _contextFactory.Invoke
                context.SetAsReadOnly

                ' The filter is an expression tree so it is translated into the database query.
                ' The null check guards the later .Value, and a meeting matches only if this
                ' employment is among its participants.
                Dim query As Expression(Of Func(Of Termine, Boolean)) =
                    Function(meeting As Termine) meeting.KundenprojektUID IsNot Nothing AndAlso
                                                 meeting.KundenprojektUID.Value = customerProjectUID AndAlso
                                                 meeting.TerminTeilnehmer.Where(Function(part) part.BeschäftigungUID = employmentUID).Count > 0

                ' ToList forces execution inside the Using block, because enumerating a deferred
                ' query after the context is disposed would throw.
                Return GetMeetings(context, query) _
                    .Select(Function(meeting) meeting) _
                    .ToList
            End Using
        End Function

        Public Function GetEmploymentProjectMeetings(employmentUID As Guid,
                                                     customerProjectUIDs As IEnumerable(Of Guid)) As IEnumerable(Of Meeting) Implements IMeetingsRepository.GetEmploymentProjectMeetings

            Using context = _contextFactory.Invoke
                context.SetAsReadOnly

                ' Contains over the given IDs is translated into an IN list, so an empty
                ' collection matches no meetings.
                Dim query As Expression(Of Func(Of Termine, Boolean)) =
                    Function(meeting As Termine) meeting.KundenprojektUID IsNot Nothing AndAlso
                                                 customerProjectUIDs.Contains(meeting.KundenprojektUID.Value) AndAlso
                                                 meeting.TerminTeilnehmer.Where(Function(part) part.BeschäftigungUID = employmentUID).Count > 0

                Return GetMeetings(context, query) _
                    .Select(Function(meeting) meeting) _
                    .ToList
            End Using
        End Function

        '--- internal results ---
        Private Function GetMeetings(context As Entities,
                                     query As Expression(Of Func(Of Termine, Boolean))) As IQueryable(Of Meeting)

            ' The category is looked up only when KategorieUID has a value. Without one,
            ' CategoryName becomes an empty string and CategoryUID becomes Nothing.
            Return context.TermineSet.Where(query).Select(Function(meeting) New With {
                            Key .meeting = meeting,
                            Key .category = If(meeting.KategorieUID.HasValue,
                                               context.KategorienSet.FirstOrDefault(Function(s) s.KategorieUID = meeting.KategorieUID.Value),
                                               Nothing)
            }).Select(Function(result) New Meeting With {
                         .City = result.meeting.Ort,
                         .EndTime = result.meeting.Bis,
                         .MeetingUID = result.meeting.TerminUID,
                         .PostCode = result.meeting.PLZ,
                         .StartTime = result.meeting.Von,
                         .StateIcon = result.meeting.Statuswerte.Symbole.SymbolKlein,
                         .Street = result.meeting.Strasse,
                         .Title = result.meeting.Titel,
                         .CategoryName = If(result.category IsNot Nothing, result.category.Bezeichnung, String.Empty),
                         .CategoryUID = If(result.category IsNot Nothing, result.category.KategorieUID, Nothing)
            })
        End Function

    End Class

End Namespace
