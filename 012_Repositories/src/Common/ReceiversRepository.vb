' Keeps an in-memory unit of work for Receiver records on top of an Entity Framework context
' factory. Add, Delete and MarkAsChanged only record pending new items, deleted AssignmentUIDs and
' changed items in three sets, and nothing reaches the database until SaveChanges. Each read opens
' a fresh context and takes the stored rows projected by the private GetReceivers. It drops rows
' whose AssignmentUID is pending change or deletion, then appends the matching pending changed and
' new items, so callers see their unsaved edits. Most reads then pass the list through
' SetReceiverInfo to fill display fields from employee and team tables. SaveChanges stages
' changed, deleted and new rows in that order on one context, saves, and only then clears the
' pending sets.
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports Lorvator.DataModels.HumanResources
Imports HumanResourcesEnums
Imports Models.Common
Imports Models.Repositories
Imports StringMethods

Namespace Common
    Public Class ReceiversRepository
        Implements IReceiversRepository

#Region "Fields"

        ''' <summary>
        ''' Invoked once per operation; every context it returns is disposed by that call's Using
        ''' block, so no context outlives a method.
        ''' </summary>
        Private _contextFactory As Func(Of Entities)
        ''' <summary>
        ''' Items edited since the last save; MarkAsChanged skips items already in _newReceivers.
        ''' </summary>
        Private _changedReceivers As New HashSet(Of Receiver)
        ''' <summary>
        ''' Holds only AssignmentUIDs, so deleting needs no loaded entity; reads filter these ids
        ''' out of stored rows and SaveDeletedReceivers removes them.
        ''' </summary>
        Private _deletedReceivers As New HashSet(Of Guid)
        ''' <summary>
        ''' Items to insert on the next save; reads merge them in after filtering the stored rows.
        ''' </summary>
        Private _newReceivers As New HashSet(Of Receiver)

#End Region

#Region "Constructor"

        Public Sub New(contextFactory As Func(Of Entities))

            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))

            _contextFactory = contextFactory
        End Sub

#End Region

#Region "Methods"

#Region "IRepository"

        Public Sub Add(item As Receiver) Implements IReceiversRepository.Add

            ' Nulls and items already pending are ignored, so adding the same item twice inserts
            ' it once.
            If item Is Nothing OrElse _newReceivers.Contains(item) Then Return

            _newReceivers.Add(item)
        End Sub

        Public Sub Delete(item As Receiver) Implements IReceiversRepository.Delete

            ' A second Delete with the same AssignmentUID does nothing.
            If item Is Nothing OrElse _deletedReceivers.Contains(item.AssignmentUID) Then Return

            ' An item that was never saved just leaves the new set: after Add(r) then Delete(r),
            ' all three sets are empty again and SaveChanges returns without opening a context.
            If _newReceivers.Contains(item) Then
                _newReceivers.Remove(item)
            Else
                _deletedReceivers.Add(item.AssignmentUID)
            End If

            ' A deleted item must not be written back by SaveChangedReceivers, so it leaves the
            ' changed set too.
            _changedReceivers.Remove(item)
        End Sub

        Public Sub MarkAsChanged(item As Receiver) Implements IReceiversRepository.MarkAsChanged

            ' New items are skipped because SaveNewReceivers inserts their current property values
            ' anyway.
            If item Is Nothing OrElse _changedReceivers.Contains(item) OrElse _newReceivers.Contains(item) Then Return

            _changedReceivers.Add(item)
        End Sub

        Public Function GetItem(id As Guid) As Receiver Implements IReceiversRepository.GetItem

            ' Pending items take precedence over stored rows: the new set is checked first, then
            ' the changed set.
            Dim item As Receiver = _newReceivers.FirstOrDefault(Function(x) x.AssignmentUID = id)

            If item Is Nothing Then
                item = _changedReceivers.FirstOrDefault(Function(x) x.AssignmentUID = id)
            End If

            ' An id that is pending deletion and found in neither set returns Nothing through the
            ' Else branch without querying; an id found nowhere returns FirstOrDefault's Nothing.
            If item Is Nothing AndAlso Not _deletedReceivers.Contains(id) Then
                Using context = _contextFactory.Invoke()
                    ' The stored result is returned as projected, without SetReceiverInfo filling
                    ' its display fields.
                    Return GetReceivers(context).FirstOrDefault(Function(x) x.AssignmentUID = id)
                End Using
            Else
                Return item
            End If
        End Function

#End Region

        ''' <summary>
        ''' Matches on the composite of link type, link UID, receiver type and receiver UID instead
        ''' of on AssignmentUID.
        ''' </summary>
        Public Function GetReceiver(linkType As EmpfängerLinkTypen, linkUID As Guid, receiverType As EmpfängerTypen, receiverUID As Guid) As Receiver Implements IReceiversRepository.GetReceiver

            Dim receiver As Receiver = _changedReceivers.FirstOrDefault(Function(x) x.LinkType = linkType AndAlso x.LinkUID = linkUID AndAlso
                                                                                    x.ReceiverType = receiverType AndAlso x.ReceiverUID = receiverUID)

            If receiver Is Nothing Then
                receiver = _newReceivers.FirstOrDefault(Function(x) x.LinkType = linkType AndAlso x.LinkUID = linkUID AndAlso
                                                                    x.ReceiverType = receiverType AndAlso x.ReceiverUID = receiverUID)
            End If

            If receiver Is Nothing Then
                Using context = _contextFactory.Invoke()

                    ' The deleted-id check runs inside the query rather than after FirstOrDefault,
                    ' so if the first matching row is pending deletion, a second matching row can
                    ' still be found.
                    receiver = GetReceivers(context).FirstOrDefault(Function(x) Not _deletedReceivers.Contains(x.AssignmentUID) AndAlso x.LinkType = linkType AndAlso x.LinkUID = linkUID AndAlso
                                                                                x.ReceiverType = receiverType AndAlso x.ReceiverUID = receiverUID)
                    If receiver IsNot Nothing Then
                        ' Only the stored result gets display info here; pending items are
                        ' returned as they are.
                        SetReceiverInfo(context, New List(Of Receiver) From {receiver})
                    End If
                End Using
            End If

            Return receiver
        End Function

        Public Function GetReceivers(linkType As EmpfängerLinkTypen, linkUIDs As IEnumerable(Of Guid)) As IEnumerable(Of Receiver) Implements IReceiversRepository.GetReceivers
            Using context = _contextFactory.Invoke()

                ' Union yields distinct ids, combining the changed items' keys with the deleted
                ' ids, so the database query excludes both.
                Dim changedOrDeletedIds = _changedReceivers.Select(Function(x) x.AssignmentUID).Union(_deletedReceivers)

                ' Excluding changed ids keeps a stale stored copy from appearing next to its
                ' edited pending version.
                Dim getUnchangedsExpression = GetReceivers(context).Where(Function(x) Not changedOrDeletedIds.Contains(x.AssignmentUID) AndAlso
                                                                                       x.LinkType = linkType AndAlso linkUIDs.Contains(x.LinkUID))

                Dim receivers = getUnchangedsExpression.ToList

                ' Pending changed and new items are filtered in memory by the same link conditions
                ' and appended after the stored rows.
                Dim getChangedExpression = _changedReceivers.Union(_newReceivers).Where(Function(x) x.LinkType = linkType AndAlso linkUIDs.Contains(x.LinkUID))

                receivers.AddRange(getChangedExpression)

                ' Every returned receiver, stored or pending, gets its display fields filled.
                Return SetReceiverInfo(context, receivers)
            End Using
        End Function

        Public Function GetItems(query As IQuery(Of Receiver)) As IEnumerable(Of Receiver) Implements IReceiversRepository.GetItems
            If query Is Nothing Then Throw New ArgumentNullException(NameOf(query))

            Using context = _contextFactory.Invoke()

                Dim receivers As List(Of Receiver)

                ' With nothing pending, the query goes straight to the database with no id
                ' exclusion.
                If _changedReceivers.Count = 0 AndAlso
                    _deletedReceivers.Count = 0 AndAlso
                    _newReceivers.Count = 0 Then

                    receivers = GetReceivers(context).Where(query.AsExpression()).ToList
                Else
                    receivers = GetReceiversWithCache(context, query)
                End If

                Return SetReceiverInfo(context, receivers)
            End Using
        End Function

#Region "Private"

        ''' <summary>
        ''' Gets a list of entities which is a combination of unchanged and changed entities in the 
        ''' context as well as newly-added entities.
        ''' </summary>
        ''' <param name="context">The <see cref="Entities"/> instance</param>
        ''' <param name="query">A query sent to the database</param>
        ''' <returns>A list of entities</returns>
        Private Function GetReceiversWithCache(context As Entities, query As IQuery(Of Receiver)) As List(Of Receiver)

            ' The query expression is applied twice: translated to SQL for stored rows here, and
            ' compiled to a delegate for the pending sets below. It must therefore be both
            ' translatable by Entity Framework and runnable in memory.
            Dim changedOrDeletedIds = _changedReceivers.Select(Function(x) x.AssignmentUID).Union(_deletedReceivers)

            Dim getUnchangedsExpression = GetReceivers(context).Where(Function(x) Not changedOrDeletedIds.Contains(x.AssignmentUID)) _
                                                               .Where(query.AsExpression())

            Dim receivers = getUnchangedsExpression.ToList

            Dim getChangedExpression = _changedReceivers.Union(_newReceivers).Where(query.AsExpression().Compile)

            receivers.AddRange(getChangedExpression)

            Return receivers
        End Function

        ''' <summary>
        ''' Completes the missing properties in a list of receivers. This method is needed because of the LINQ translation limitation
        ''' </summary>
        ''' <param name="context">The <see cref="Entities"/> instance</param>
        ''' <param name="receivers">The list of receiver for which the missing info must be set</param>
        ''' <returns>The list of receivers with info</returns>
        Private Function SetReceiverInfo(context As Entities, receivers As List(Of Receiver)) As List(Of Receiver)

            ' Skips the two lookup queries when there is nothing to fill.
            If receivers.Count = 0 Then Return receivers

            ' Loads every employment joined to its employee, keyed by BeschäftigungUID, so an
            ' employee receiver's ReceiverUID is looked up as that key. The whole set is read no
            ' matter how few receivers are in the list.
            Dim employees = (From employment In context.ADR_BeschäftigungenSet
                             Join employee In context.ADRSet On employment.MitarbeiterUID Equals employee.MitarbeiterUID
                             Select employment.BeschäftigungUID, employee.Rufname, employee.Kürzel, employee.ADR_Fotos.FotoKlein, employment.Farbe
                             ).ToDictionary(Function(x) x.BeschäftigungUID, Function(x) x)

            ' Likewise loads every team, keyed by TeamUID.
            Dim teams = (From team In context.FST_TeamsSet
                         Select team.TeamUID, team.Bezeichnung, team.Kürzel, team.Farbe
                         ).ToDictionary(Function(x) x.TeamUID, Function(x) x)

            For Each receiver In receivers

                ' Receivers of any other type keep their display fields unchanged; a ReceiverUID
                ' missing from the matching dictionary makes the indexer throw
                ' KeyNotFoundException.
                Select Case receiver.ReceiverType

                    Case EmpfängerTypen.Employee
                        receiver.ReceiverName = employees(receiver.ReceiverUID).Rufname
                        receiver.ReceiverShortname = employees(receiver.ReceiverUID).Kürzel
                        receiver.ReceiverIcon = employees(receiver.ReceiverUID).FotoKlein
                        receiver.ReceiverColor = employees(receiver.ReceiverUID).Farbe

                    ' Teams have no icon here, so ReceiverIcon keeps whatever value it had.
                    Case EmpfängerTypen.Team
                        receiver.ReceiverName = teams(receiver.ReceiverUID).Bezeichnung
                        receiver.ReceiverShortname = teams(receiver.ReceiverUID).Kürzel
                        receiver.ReceiverColor = teams(receiver.ReceiverUID).Farbe

                End Select
            Next

            Return receivers
        End Function

        ''' <summary>
        ''' Returns an unexecuted IQueryable, so filters that callers add run in SQL; the display
        ''' fields are not part of this projection.
        ''' </summary>
        Private Function GetReceivers(context As Entities) As IQueryable(Of Receiver)
            Return From x In context.EmpfängerSet
                   Select New Receiver With {.AssignmentUID = x.ZuweisungUID, .ChangedAt = x.GeändertAm,
                                             .CreatedAt = x.ErstelltAm, .LinkType = x.LinkType,
                                             .LinkUID = x.LinkUID, .Note = x.Notiz, .ReceiverType = x.EmpfängerTyp,
                                             .ReceiverUID = x.EmpfängerUID}
        End Function

#End Region

        ''' <summary>
        ''' Returns the LinkUIDs of matching receivers, not their AssignmentUIDs; the list is not
        ''' de-duplicated, so two receivers on the same link yield that id twice.
        ''' </summary>
        Public Function GetReceivedObjectIds(query As IQuery(Of Receiver)) As IEnumerable(Of Guid) Implements IReceiversRepository.GetReceivedObjectIds
            If query Is Nothing Then Throw New ArgumentNullException(NameOf(query))

            Using context = _contextFactory.Invoke()

                Dim changedOrDeletedIds = _changedReceivers.Select(Function(x) x.AssignmentUID).Union(_deletedReceivers)

                Dim getUnchangedsExpression = GetReceivers(context).Where(Function(x) Not changedOrDeletedIds.Contains(x.AssignmentUID)) _
                                                                   .Where(query.AsExpression())

                Dim receiverIds = getUnchangedsExpression.Select(Function(x) x.LinkUID).ToList

                Dim getChangedExpression = _changedReceivers.Union(_newReceivers).Where(query.AsExpression().Compile) _
                                           .Select(Function(x) x.LinkUID)

                receiverIds.AddRange(getChangedExpression)

                Return receiverIds
            End Using
        End Function

        ''' <summary>
        ''' Drops all pending work without touching the database.
        ''' </summary>
        Public Sub ClearChanges() Implements IReceiversRepository.ClearChanges
            _changedReceivers.Clear()
            _deletedReceivers.Clear()
            _newReceivers.Clear()
        End Sub

        Public Sub SaveChanges() Implements IReceiversRepository.SaveChanges
            ' With nothing pending, no context is created at all.
            If _changedReceivers.Count = 0 AndAlso
                _deletedReceivers.Count = 0 AndAlso
                _newReceivers.Count = 0 Then Return

            Using context = _contextFactory.Invoke()
                ' Opening the connection up front keeps one connection for the staging queries and
                ' the final save, instead of Entity Framework opening and closing it for each
                ' command.
                context.Database.Connection.Open()
                SaveChanges(context)
                context.SaveChanges()
                ' Runs only after context.SaveChanges succeeds; if saving throws, the pending sets
                ' remain so the caller can retry or clear them.
                ClearChanges()
            End Using
        End Sub

        ''' <summary>
        ''' Only stages work on the given context: the caller must call context.SaveChanges and then
        ''' ClearChanges, or a later save would stage the same work again.
        ''' </summary>
        Public Sub SaveChanges(context As Entities)
            If _changedReceivers.Count > 0 Then
                SaveChangedReceivers(context)
            End If
            If _deletedReceivers.Count > 0 Then
                SaveDeletedReceivers(context)
            End If
            If _newReceivers.Count > 0 Then
                SaveNewReceivers(context)
            End If
        End Sub

        Private Sub SaveChangedReceivers(context As Entities)
            ' Deferred; it is enumerated when the query below is translated into an IN list.
            Dim assignmentIds = _changedReceivers.Select(Function(x) x.AssignmentUID)

            Dim storedReceivers = context.EmpfängerSet _
                                               .Where(Function(x) assignmentIds.Contains(x.ZuweisungUID)) _
                                               .ToDictionary(Function(x) x.ZuweisungUID, Function(x) x)
            Dim receiver As Empfänger = Nothing

            For Each changedReceiver In _changedReceivers
                ' Changed items with no stored row are skipped silently. Found entities are
                ' tracked by the context, so assigning their properties is enough for
                ' context.SaveChanges to write them.
                If storedReceivers.TryGetValue(changedReceiver.AssignmentUID, receiver) Then
                    receiver.EmpfängerTyp = changedReceiver.ReceiverType
                    receiver.EmpfängerUID = changedReceiver.ReceiverUID
                    receiver.ErstelltAm = changedReceiver.CreatedAt
                    receiver.GeändertAm = changedReceiver.ChangedAt
                    receiver.LinkType = changedReceiver.LinkType
                    receiver.LinkUID = changedReceiver.LinkUID
                    receiver.Notiz = changedReceiver.Note
                    receiver.ZuweisungUID = changedReceiver.AssignmentUID
                End If
            Next
        End Sub

        Private Sub SaveDeletedReceivers(context As Entities)
            ' Loads the matching rows first because RemoveRange works on tracked entities.
            context.EmpfängerSet.RemoveRange(context.EmpfängerSet.Where(Function(x) _deletedReceivers.Contains(x.ZuweisungUID)).ToList)
        End Sub

        Private Sub SaveNewReceivers(context As Entities)
            ' A lazy projection that AddRange enumerates; each new row keeps the caller's
            ' AssignmentUID as its ZuweisungUID.
            Dim newReceivers = _newReceivers.Select(Function(x) New Empfänger With {.EmpfängerTyp = x.ReceiverType, .EmpfängerUID = x.ReceiverUID,
                                                        .ErstelltAm = x.CreatedAt, .GeändertAm = x.ChangedAt,
                                                        .LinkType = x.LinkType, .LinkUID = x.LinkUID,
                                                        .Notiz = x.Note, .ZuweisungUID = x.AssignmentUID})

            context.EmpfängerSet.AddRange(newReceivers)
        End Sub

#End Region

    End Class
End Namespace
