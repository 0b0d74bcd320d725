' Tracks pending additions, edits and deletions of customer communications in memory and writes
' them to the database as one batch. Reads merge stored rows with these pending changes, so
' callers see their unsaved work. SaveChanges opens a fresh context, applies edits, then
' deletions, then inserts, commits and clears the pending sets. The overload taking a context lets
' a caller apply the changes inside its own context and commit there. ClearChanges discards
' pending work without writing anything.
Imports Lorvator.DataModels.HumanResources
Imports HumanResourcesEnums
Imports Models.CustomerManagement

Namespace CustomerManagement
   Public Class CommunicationsRepository
      Implements ICommunicationsRepository

      Private _contextFactory As Func(Of Entities)
      ''' <summary>
      ''' The three sets hold work not yet saved. Membership and duplicate checks rely on
      ''' CustomerCommunication's own equality.
      ''' </summary>
      Private _changedCommunications As HashSet(Of CustomerCommunication) = New HashSet(Of CustomerCommunication)
      Private _deletedCommunications As HashSet(Of Guid) = New HashSet(Of Guid)
      Private _newCommunications As HashSet(Of CustomerCommunication) = New HashSet(Of CustomerCommunication)

      Public Sub New(contextFactory As Func(Of Entities))
         If IsNothing(contextFactory) Then Throw New ArgumentNullException("contextFactory")

         _contextFactory = contextFactory
      End Sub

      Public Sub Add(communication As CustomerCommunication) Implements ICommunicationsRepository.Add
         ' Null is ignored, and adding the same communication twice queues it only once.
         If Not IsNothing(communication) AndAlso Not _newCommunications.Contains(communication) Then _newCommunications.Add(communication)
      End Sub

      Public Sub Delete(communication As CustomerCommunication) Implements ICommunicationsRepository.Delete
         If Not IsNothing(communication) Then
            ' A communication that was never saved is just dropped from the pending inserts, so no
            ' delete is issued for a row that does not exist.
            If _newCommunications.Contains(communication) Then
               _newCommunications.Remove(communication)
            Else
               _deletedCommunications.Add(communication.CommunicationUID)
            End If

            ' It is also removed from the pending edits, so no update is attempted for a record
            ' that is being deleted or discarded.
            _changedCommunications.Remove(communication)
         End If
      End Sub

      Public Sub MarkAsChanged(communication As CustomerCommunication) Implements ICommunicationsRepository.MarkAsChanged
         If Not IsNothing(communication) AndAlso Not _changedCommunications.Contains(communication) Then _changedCommunications.Add(communication)
      End Sub

      Public Function GetCommunications(customerIds As IEnumerable(Of Guid)) As IEnumerable(Of CustomerCommunication) Implements ICommunicationsRepository.GetCommunications
         ' A null ID list yields an empty result rather than an error.
         If IsNothing(customerIds) Then Return {}

         Using context As Entities = _contextFactory.Invoke
            context.SetAsReadOnly()

            ' Changed and deleted IDs are filtered out of the stored rows. The in-memory copy of
            ' an edited record then replaces the stored one, and deleted records disappear before
            ' they are saved.
            Dim excludedIds = _changedCommunications.Select(Function(x) x.CommunicationUID).Union(_deletedCommunications)

            ' A communication without a type gets TypeColor -1, while its type name and shortname
            ' come from the missing navigation.
            Dim communications = (From x In context.KundenKontaktaufnahmenSet
                                  Where Not excludedIds.Contains(x.KontaktaufnahmeUID) AndAlso customerIds.Contains(x.KundeUID)
                                  Let type = x.Typen
                                  Select New CustomerCommunication With {
                                     .Action = x.Aktion,
                                     .CommunicationUID = x.KontaktaufnahmeUID,
                                     .ContactWay = CType(x.KontaktDurch, KontaktwegeEnum),
                                     .CustomerUID = x.KundeUID,
                                     .Day = x.Datum,
                                     .Duration = x.Dauer,
                                     .Reason = x.Grund,
                                     .TaskUID = x.AufgabeUID,
                                     .TypeColor = If(type Is Nothing, -1, type.Farbe),
                                     .TypeName = type.Bezeichnung,
                                     .TypeShortname = type.Kürzel,
                                     .TypeUID = x.TypUID}).ToList

            ' Pending new and changed records for the requested customerIds are appended. Deletions
            ' still win over both.
            Dim l = _changedCommunications.Union(_newCommunications).Where(Function(x) Not _deletedCommunications.Contains(x.CommunicationUID) AndAlso customerIds.Contains(x.CustomerUID))
            communications.AddRange(l)

            Return communications
         End Using
      End Function

      Public Sub ClearChanges() Implements ICommunicationsRepository.ClearChanges
         _changedCommunications.Clear()
         _deletedCommunications.Clear()
         _newCommunications.Clear()
      End Sub

      Public Sub SaveChanges() Implements ICommunicationsRepository.SaveChanges
         Using context As Entities = _contextFactory.Invoke
            context.Database.Connection.Open()
            ' Pending changes are cleared only after the commit succeeds. If context.SaveChanges
            ' throws, the sets keep their contents and can be saved again.
            SaveChanges(context)
            context.SaveChanges()
            ClearChanges()
         End Using
      End Sub

      ''' <summary>
      ''' This overload only stages changes on the given context. The caller must commit that
      ''' context and then call ClearChanges, or the same changes will be staged again next time.
      ''' </summary>
      Public Sub SaveChanges(context As Entities)
         ' Empty sets are skipped, so no query is sent for them.
         If _changedCommunications.Count > 0 Then SaveChangedCommunications(context)
         If _deletedCommunications.Count > 0 Then SaveDeletedCommunications(context)
         If _newCommunications.Count > 0 Then SaveNewCommunications(context)
      End Sub

      Private Sub SaveChangedCommunications(context As Entities)
         Dim changedIds = _changedCommunications.Select(Function(x) x.CommunicationUID)
         ' Only rows whose IDs are pending are loaded, keyed by ID for lookup.
         Dim communications = (From entity In context.KundenKontaktaufnahmenSet
                              Where changedIds.Contains(entity.KontaktaufnahmeUID)).ToDictionary(Function(x) x.KontaktaufnahmeUID, Function(x) x)
         Dim row As KundenKontaktaufnahmen = Nothing
         For Each communication In _changedCommunications
            ' An edited communication whose row no longer exists is skipped silently rather than
            ' inserted.
            If communications.TryGetValue(communication.CommunicationUID, row) Then
               row.Aktion = communication.Action
               row.AufgabeUID = communication.TaskUID
               row.Datum = communication.Day
               row.Dauer = communication.Duration
               row.Grund = communication.Reason
               row.KontaktaufnahmeUID = communication.CommunicationUID
               row.KontaktDurch = communication.ContactWay
               row.KundeUID = communication.CustomerUID
               row.TypUID = communication.TypeUID
            End If
         Next
      End Sub

      Private Sub SaveDeletedCommunications(context As Entities)
         ' The matching rows are loaded and then removed. Deleted IDs with no stored row are
         ' simply ignored.
         context.KundenKontaktaufnahmenSet.RemoveRange((From entity In context.KundenKontaktaufnahmenSet
                                                       Where _deletedCommunications.Contains(entity.KontaktaufnahmeUID)).ToList)
      End Sub

      Private Sub SaveNewCommunications(context As Entities)
         ' The projection is lazy. AddRange enumerates it and creates one new row per pending
         ' communication, with the key taken from the model's CommunicationUID.
         Dim communications = From x In _newCommunications Select
                              New KundenKontaktaufnahmen With {
                              .Aktion = x.Action,
                              .AufgabeUID = x.TaskUID,
                              .Datum = x.Day,
                              .Dauer = x.Duration,
                              .Grund = x.Reason,
                              .KontaktaufnahmeUID = x.CommunicationUID,
                              .KontaktDurch = x.ContactWay,
                              .KundeUID = x.CustomerUID,
                              .TypUID = x.TypeUID
                              }

         context.KundenKontaktaufnahmenSet.AddRange(communications)
      End Sub
   End Class
End Namespace
