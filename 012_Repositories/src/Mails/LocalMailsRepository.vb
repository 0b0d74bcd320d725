' Keeps a unit of work for mails in a LiteDB collection. Add, AddRange, Delete and MarkAsChanged
' only record mails in three in-memory sets, and SaveChanges writes those sets to the "mails"
' collection. The queries merge stored mails with pending ones: stored records whose Id is pending
' as changed or deleted are skipped, and matching new and changed mails are appended from memory,
' so callers see unsaved edits. The queries and the parameterless SaveChanges each open their own
' database from the factory and dispose it.
Imports LiteDB
Imports Models.Mails

Namespace Mails
Public Class LocalMailsRepository
    Implements ILocalMailsRepository

    Public Const dbTableName As String = "mails"

    Private _dbFactory As Func(Of LiteDatabase)
    Private _newMails As HashSet(Of MailBase) = New HashSet(Of MailBase)
    Private _changedMails As HashSet(Of MailBase) = New HashSet(Of MailBase)
    ''' <summary>
    ''' Deleted mails are kept by Id only, because the delete query matches on Id alone.
    ''' </summary>
    Private _deletedMails As HashSet(Of Guid) = New HashSet(Of Guid)


    Public Sub New(dbFactory As Func(Of LiteDatabase))
        If dbFactory Is Nothing Then Throw New ArgumentNullException(NameOf(dbFactory))
        _dbFactory = dbFactory
    End Sub

    ' Methods only mark mails in memory for update
    Public Sub Add(mail As MailBase) Implements ILocalMailsRepository.Add
        ' Add new mail only if not already exists
        If mail IsNot Nothing AndAlso Not _newMails.Contains(mail) Then
            _newMails.Add(mail)
        End If
    End Sub

    Public Sub AddRange(mails As IEnumerable(Of MailBase)) Implements ILocalMailsRepository.AddRange
        ' HashSet.Add ignores items already present, so a repeated mail is still queued once.
        If mails IsNot Nothing AndAlso mails.Count > 0 Then
            For Each mail As MailBase In mails
                _newMails.Add(mail)
            Next
        End If
    End Sub

    Public Sub Delete(mail As MailBase) Implements ILocalMailsRepository.Delete
        If mail IsNot Nothing Then
            ' A mail that was never saved is simply dropped from the pending inserts, so nothing
            ' is deleted in the database for it.
            If _newMails.Contains(mail) Then
                ' Remove new hitherto unsaved mail
                _newMails.Remove(mail)
            Else
                _deletedMails.Add(mail.Id)

                ' Remove item from changed items if exists
                If _changedMails.Contains(mail) Then _changedMails.Remove(mail)
            End If
        End If
    End Sub

    Public Sub MarkAsChanged(mail As MailBase) Implements ILocalMailsRepository.MarkAsChanged
        If mail IsNot Nothing Then
            ' Add item to be changed only if not already new or already added to be changed
            If Not _newMails.Contains(mail) AndAlso Not _changedMails.Contains(mail) Then
                _changedMails.Add(mail)
            End If
        End If
    End Sub

    Public Sub ClearChanges() Implements ILocalMailsRepository.ClearChanges
        _newMails.Clear()
        _changedMails.Clear()
        _deletedMails.Clear()
    End Sub

    Public Sub SaveChanges() Implements ILocalMailsRepository.SaveChanges
        ' ClearChanges runs only if the save does not throw, so a failed save leaves the pending
        ' sets intact.
        Using db As LiteDatabase = _dbFactory.Invoke
            SaveChanges(db)
            ClearChanges()
        End Using
    End Sub

    ''' <summary>
    ''' Unlike the parameterless overload, this one leaves the pending sets filled and does not
    ''' dispose the database, so the caller must call ClearChanges afterwards.
    ''' </summary>
    Public Sub SaveChanges(db As LiteDatabase)
        Dim dbMails As LiteCollection(Of MailBase) = db.GetCollection(Of MailBase)(dbTableName)

        ' Writes run as updates, then deletes, then inserts. A mail that was changed and then
        ' deleted has already left _changedMails in Delete, so it is only deleted.
        If _changedMails.Count > 0 Then SaveChangedMails(dbMails)
        If _deletedMails.Count > 0 Then SaveDeletedMails(dbMails)
        If _newMails.Count > 0 Then SaveNewMails(dbMails)
    End Sub

    Private Sub SaveNewMails(mails As LiteCollection(Of MailBase))
        mails.Insert(_newMails)
    End Sub

    Private Sub SaveChangedMails(mails As LiteCollection(Of MailBase))
        mails.Update(_changedMails)
    End Sub

    Private Sub SaveDeletedMails(mails As LiteCollection(Of MailBase))
        ' Removes every stored document whose Id is in the set. Ids with no stored record delete
        ' nothing.
        mails.DeleteMany(Function(s) _deletedMails.Contains(s.Id))
    End Sub

    Public Function GetMails(ids As IEnumerable(Of Guid)) As IList(Of MailBase) Implements ILocalMailsRepository.GetMails
        Using db As LiteDatabase = _dbFactory.Invoke
            ' For example, if saved mail A is marked changed, the stored A is skipped here and the
            ' in-memory A is appended below, so A appears once with its edits.
            Dim deletedOrChanged = _changedMails.Select(Function(s) s.Id).Union(_deletedMails)

            Dim found = db.GetCollection(Of MailBase)(dbTableName).
                Find(Function(s) ids.Contains(s.Id) AndAlso Not deletedOrChanged.Contains(s.Id)).
                ToList()
            found.AddRange(_newMails.Union(_changedMails).Where(
                Function(mail)
                    Return ids.Contains(mail.Id)
                End Function))
            Return found
        End Using
    End Function

    Public Function GetServerMails(serverId As Guid, Optional searchText As String = Nothing) As IList(Of MailBase) Implements ILocalMailsRepository.GetServerMails

        Using db As LiteDatabase = _dbFactory.Invoke
            ' Null, empty or whitespace search text turns the subject and sender filter off.
            Dim search As Boolean = Not String.IsNullOrWhiteSpace(searchText)
            Dim deletedOrChanged = _changedMails.Select(Function(s) s.Id).Union(_deletedMails).ToList

            ' The server filter runs in the database query, while the pending exclusion and the
            ' text match run in memory on the results. String.Contains is case-sensitive.
            Dim found = db.GetCollection(Of MailBase)(dbTableName).
                Find(Query.EQ(NameOf(MailBase.ReceivedFromServerId), serverId)).
                Where(Function(s)
                          Return Not deletedOrChanged.Contains(s.Id) AndAlso
                              (Not search OrElse
                               s.Subject.Contains(searchText) OrElse
                               s.Sender.Contains(searchText))
                      End Function).
                ToList

            found.AddRange(_newMails.Union(_changedMails).
                           Where(Function(mail)
                                     ' Pending mails without a server Id never match.
                                     Return mail.ReceivedFromServerId.HasValue AndAlso
                                         mail.ReceivedFromServerId.Value = serverId AndAlso
                                         (Not search OrElse
                                          mail.Subject.Contains(searchText) OrElse
                                          mail.Sender.Contains(searchText))
                                 End Function))

            Return found
        End Using
    End Function

    Public Function GetServerMails(serverId As Guid, ids As IEnumerable(Of Guid)) As IList(Of MailBase) Implements ILocalMailsRepository.GetServerMails
        Using db As LiteDatabase = _dbFactory.Invoke
            Dim deletedOrChanged = _changedMails.Select(Function(s) s.Id).Union(_deletedMails).ToList

            ' Uses the same merge as the search overload, but a mail must match both the server
            ' and one of the given Ids.
            Dim found = db.GetCollection(Of MailBase)(dbTableName).
                Find(Query.EQ(NameOf(MailBase.ReceivedFromServerId), serverId)).
                Where(Function(s) Not deletedOrChanged.Contains(s.Id) AndAlso ids.Contains(s.Id)).
                ToList

            found.AddRange(_newMails.Union(_changedMails).
                           Where(Function(mail)
                                     Return mail.ReceivedFromServerId.HasValue AndAlso
                                         mail.ReceivedFromServerId.Value = serverId AndAlso
                                         ids.Contains(mail.Id)
                                 End Function))
            Return found
        End Using
    End Function
End Class
End Namespace
