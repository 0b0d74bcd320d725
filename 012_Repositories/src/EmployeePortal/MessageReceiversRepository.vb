' Buffers message-receiver edits in memory and writes them through a database context that is
' created for each operation. Add and MarkAsChanged collect entries in two sets. GetReceivers
' merges stored rows with the pending changed entries, so callers see their unsaved edits.
' SaveChanges copies answers and done flags onto loaded rows, inserts the new rows, commits, and
' then empties both buffers.
Imports Lorvator.DataModels.HumanResources
Imports Models
Imports Models.EmployeePortal
Imports Models.Repositories

Namespace EmployeePortal

  Public Class MessageReceiversRepository : Implements IMessageReceiversRepository

#Region "Private Fields"

    ''' <summary>
    ''' Invoked once per GetReceivers or parameterless SaveChanges call, and each context is
    ''' disposed when that call ends.
    ''' </summary>
    Private _contextFactory As Func(Of Entities)
    ''' <summary>
    ''' Pending edits to existing receivers; only Answer and IsDone from these are written back.
    ''' </summary>
    Private _changedReceivers As New HashSet(Of MessageReceiver)
    Private _newReceivers As New HashSet(Of MessageReceiver)

#End Region

#Region "Constructor"

    Public Sub New(contextFactory As Func(Of Entities))
      If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
      _contextFactory = contextFactory
    End Sub

#End Region

#Region "Public Methods"

    Public Sub Add(receiver As MessageReceiver) Implements IMessageReceiversRepository.Add
      ' Null receivers are ignored, and repeated adds of the same receiver keep a single entry.
      If receiver IsNot Nothing AndAlso Not _newReceivers.Contains(receiver) Then
        _newReceivers.Add(receiver)
      End If
    End Sub

    Public Sub MarkAsChanged(item As MessageReceiver) Implements IMessageReceiversRepository.MarkAsChanged
      If item IsNot Nothing AndAlso Not _changedReceivers.Contains(item) Then
        _changedReceivers.Add(item)
      End If
    End Sub

    Public Function GetReceivers(query As IQuery(Of MessageReceiver)) As IEnumerable(Of MessageReceiver) Implements IMessageReceiversRepository.GetReceivers
      If query Is Nothing Then Throw New ArgumentNullException(NameOf(query))

      Using context = _contextFactory.Invoke
        ' Stored rows whose ReceiverUID matches a changed receiver are dropped so that the
        ' buffered copy replaces them. For example, if receiver 5 was marked changed, row 5 from
        ' the database is excluded and the buffered receiver 5 is added back only if it satisfies
        ' the query.
        Dim ids = _changedReceivers.Select(Function(y) y.ReceiverUID)
        Dim receivers = GetReceivers(context).Where(Function(x) Not ids.Contains(x.ReceiverUID)).Where(query.AsExpression).ToList
        ' The same query expression filters the in-memory set. ToList above materialises the
        ' database rows before the context is disposed.
        receivers.AddRange(_changedReceivers.AsQueryable.Where(query.AsExpression))
        Return receivers
      End Using

    End Function

    Private Function GetReceivers(context As Entities) As IQueryable(Of MessageReceiver)
      ' Projects entity columns onto MessageReceiver while staying IQueryable, so callers' filters
      ' run inside the database query.
      Return context.NachrichtenempfängerSet.Select(Function(x) _
                                                      New MessageReceiver With {.Answer = x.Antwort,
                                                                                .IsDone = x.Erledigt,
                                                                                .MessageUID = x.NachrichtUID,
                                                                                .ReceiverEmploymentUID = x.EmpfängerBeschäftigungUID,
                                                                                .ReceiverUID = x.NachrichtenempfängerUID,
                                                                                .ReceiverUserUID = x.EmpfängerBenutzerUID,
                                                                                .SenderEmploymentUID = x.AbsenderBeschäftigungUID})
    End Function

    Public Sub ClearChanges() Implements IMessageReceiversRepository.ClearChanges
      _changedReceivers.Clear()
      _newReceivers.Clear()
    End Sub

    Public Sub SaveChanges() Implements IMessageReceiversRepository.SaveChanges
      Using context = _contextFactory.Invoke
        ' Stage, commit, then clear, in that order. If context.SaveChanges throws, the buffers
        ' survive for a retry.
        SaveChanges(context)
        context.SaveChanges()
        ClearChanges()
      End Using
    End Sub

    ''' <summary>
    ''' Only stages changes on the given context. The caller must commit it and call ClearChanges.
    ''' </summary>
    Public Sub SaveChanges(context As Entities)
      If _changedReceivers.Count > 0 Then SaveChangedReceivers(context)
      If _newReceivers.Count > 0 Then SaveNewReceivers(context)
    End Sub

    Private Sub SaveChangedReceivers(context As Entities)
      Dim ids = _changedReceivers.Select(Function(x) x.ReceiverUID)
      ' Loads only rows whose keys are buffered, keyed by UID. Buffered items without a matching
      ' row are skipped below.
      Dim receivers = context.NachrichtenempfängerSet.Where(Function(x) ids.Contains(x.NachrichtenempfängerUID)).ToDictionary(Function(x) x.NachrichtenempfängerUID, Function(x) x)
      Dim receiver As Nachrichtenempfänger = Nothing
      For Each item In _changedReceivers
        If receivers.TryGetValue(item.ReceiverUID, receiver) Then
          receiver.Antwort = item.Answer
          receiver.Erledigt = item.IsDone
        End If
      Next
    End Sub

    Private Sub SaveNewReceivers(context As Entities)
      Dim receivers = _newReceivers.Select(Function(x) _
                                             New Nachrichtenempfänger With {.AbsenderBeschäftigungUID = x.SenderEmploymentUID,
                                                                            .EmpfängerBenutzerUID = x.ReceiverUserUID,
                                                                            .EmpfängerBeschäftigungUID = x.ReceiverEmploymentUID,
                                                                            .EmpfängerIstBenutzer = x.ReceiverUserUID.HasValue,
                                                                            .NachrichtenempfängerUID = x.ReceiverUID,
                                                                            .NachrichtUID = x.MessageUID})
      context.NachrichtenempfängerSet.AddRange(receivers)
    End Sub

#End Region

  End Class

End Namespace
