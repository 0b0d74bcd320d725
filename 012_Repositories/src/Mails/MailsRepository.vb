' Stages Mail objects in memory as new, changed or deleted, then writes them through one Entities
' context when SaveChanges runs. It maps Mail properties onto the Mails entity columns and joins
' each recipient list into a semicolon-separated string. Reads merge the staged state with stored
' rows: staged new and changed mails replace stored rows with the same id, and deleted ids are
' left out. Rows read back are mapped to Mail and filled with category and group names through two
' batched lookups. A successful parameterless SaveChanges empties the staging sets through
' ClearChanges.
Imports System.Data.Entity
Imports System.Text
Imports Lorvator.DataModels.HumanResources
Imports HumanResourcesEnums
Imports Models.Mails

Namespace Mails
    Public Class MailsRepository
        Implements IMailsRepository

#Region "Fields"

        ''' <summary>
        ''' Invoked once per public read or save, so each operation creates and disposes its own
        ''' context instead of keeping one alive between calls.
        ''' </summary>
        Private _contextFactory As Func(Of Entities)

        ''' <summary>
        ''' Mails staged for insert; the full object is kept because SaveNew copies every column
        ''' from it.
        ''' </summary>
        Private ReadOnly _new As New HashSet(Of Mail)
        Private ReadOnly _changed As New HashSet(Of Mail)
        ''' <summary>
        ''' Only ids are kept for deletions, because SaveDeleted finds the stored rows by MailUID
        ''' alone.
        ''' </summary>
        Private ReadOnly _deleted As New HashSet(Of Guid)

#End Region 'Fields

#Region "Constructors"

        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))

            _contextFactory = contextFactory
        End Sub

#End Region 'Constructors

#Region "Public Consts"

        ''' <summary>
        '''     Definiert die Beschriftung was verwendet wird um die einzelnen Adressen voneinander zu trennen
        ''' </summary>
        Public Const AddressesSeperator As Char = ";"c

#End Region 'Public Consts

#Region "Public Methods"

        Public Sub Add(mail As Mail) Implements IMailsRepository.Add
            ' A Nothing mail or one already staged as new is ignored.
            If mail Is Nothing OrElse _new.Contains(mail) Then Return

            _new.Add(mail)
        End Sub

        Public Sub AddRange(mails As IEnumerable(Of Mail)) Implements IMailsRepository.AddRange
            For Each mail In mails
                Add(mail)
            Next
        End Sub

        Public Sub ClearChanges() Implements IMailsRepository.ClearChanges
            _new.Clear()
            _changed.Clear()
            _deleted.Clear()
        End Sub

        Public Sub Delete(mail As Mail) Implements IMailsRepository.Delete
            ' A mail still in _new never reached the database, so removing it from staging is
            ' enough and no delete is recorded.
            If mail Is Nothing OrElse _new.Remove(mail) Then Return

            _deleted.Add(mail.Id)
            ' A deleted mail must not also be updated, so any pending change for it is dropped.
            _changed.Remove(mail)
        End Sub

        Public Sub MarkAsChanged(mail As Mail) Implements IMailsRepository.MarkAsChanged
            ' New mails are written in full by SaveNew and deleted ones will be removed, so
            ' neither needs change tracking.
            If mail Is Nothing OrElse _new.Contains(mail) OrElse _deleted.Contains(mail.Id) Then Return

            _changed.Add(mail)
        End Sub

        Public Sub SaveChanges() Implements IMailsRepository.SaveChanges
            Using context = _contextFactory.Invoke()
                ' Opening the connection explicitly keeps one connection for the lookup queries in
                ' SaveChanged and SaveDeleted and for the final context.SaveChanges.
                context.Database.Connection.Open()

                SaveChanges(context)

                context.SaveChanges()

                ' Runs only if context.SaveChanges did not throw, so after a failure the staged
                ' changes remain and can be saved again.
                ClearChanges()
            End Using
        End Sub

        ''' <summary>
        ''' Lets a caller add these staged changes to its own context; this overload neither calls
        ''' context.SaveChanges nor clears the staging sets, so the caller must do both.
        ''' </summary>
        Public Sub SaveChanges(context As Entities)
            If _changed.Count > 0 Then SaveChanged(context)
            If _deleted.Count > 0 Then SaveDeleted(context)
            If _new.Count > 0 Then SaveNew(context)
        End Sub

#End Region 'Public Methods

#Region "Private Methods"

        ''' <summary>
        ''' Sammelt alle aktuell geänderten Eigenschaften die über eine EF Property verfügen und übernimmt diese in die Datenbank
        ''' </summary>
        ''' <param name="context"></param>
        Private Sub SaveChanged(context As Entities)
            ' Deferred projection; the query below turns it into an id list for the database
            ' filter.
            Dim changedIds = _changed.Select(Function(s) s.Id)

            ' Loads only the stored rows being changed, keyed by MailUID for lookup in the loop.
            Dim entities = (From s In context.MailsSet
                            Where changedIds.Contains(s.MailUID)).ToDictionary(Function(k) k.MailUID, Function(v) v)

            Dim entity As Lorvator.DataModels.HumanResources.Mails = Nothing

            For Each changedMail In _changed

                ' A changed mail with no stored row is skipped. Creator, creation date and MailUID
                ' are not copied, so they keep their stored values.
                If entities.TryGetValue(changedMail.Id, entity) Then
                    With entity
                        .Absender = changedMail.Sender
                        .BCC = GetAddressesString(changedMail.BlindCarbonCopy)
                        .Betreff = changedMail.Subject
                        .CC = GetAddressesString(changedMail.CarbonCopy)
                        .Empfänger = GetAddressesString(changedMail.Receivers)
                        .GruppeUID = changedMail.GroupId
                        .KategorieUID = changedMail.CategoryId
                        .LinkTyp = changedMail.LinkTyp
                        .LinkUID = changedMail.LinkId
                        .Richtung = changedMail.Direction
                        .Text = changedMail.HTMLBody
                        .Titel = changedMail.Titel
                        .Notiz = changedMail.Note
                        .ParentUID = changedMail.ParentId
                        .Sichtbarkeitslevel = changedMail.Visibility
                        .Status = changedMail.State
                    End With
                End If

            Next
        End Sub

        Private Sub SaveDeleted(context As Entities)
            ' Loads the rows whose ids are staged for deletion and marks them removed; the delete
            ' itself happens at context.SaveChanges.
            context.MailsSet.RemoveRange(From s In context.MailsSet
                                         Where _deleted.Contains(s.MailUID))
        End Sub

        Private Sub SaveNew(context As Entities)
            ' Runs over the in-memory _new set, so GetAddressesString can be called inside the
            ' projection; AddRange enumerates it once.
            Dim entities = From mail In _new
                           Select New Lorvator.DataModels.HumanResources.Mails With {
                               .Absender = mail.Sender,
                               .BCC = GetAddressesString(mail.BlindCarbonCopy),
                               .Betreff = mail.Subject,
                               .CC = GetAddressesString(mail.CarbonCopy),
                               .Empfänger = GetAddressesString(mail.Receivers),
                               .ErstellerUID = mail.CreatorId,
                               .ErstelltAm = mail.CreatedAt,
                               .GruppeUID = mail.GroupId,
                               .KategorieUID = mail.CategoryId,
                               .LinkTyp = mail.LinkTyp,
                               .LinkUID = mail.LinkId,
                               .MailUID = mail.Id,
                               .Richtung = mail.Direction,
                               .Text = mail.HTMLBody,
                               .Titel = mail.Titel,
                               .Notiz = mail.Note,
                               .ParentUID = mail.ParentId,
                               .Sichtbarkeitslevel = mail.Visibility,
                               .Status = mail.State}

            context.MailsSet.AddRange(entities)
        End Sub

        Public Function GetMail(id As Guid) As Mail Implements IMailsRepository.GetMail
            Using context = _contextFactory.Invoke().SetAsReadOnly()
                context.Database.Connection.Open()

                ' Staged mails take precedence and are returned as the same instances held in
                ' staging.
                Dim mail = _new.Union(_changed).FirstOrDefault(Function(s) s.Id = id)

                ' An id staged for deletion yields Nothing, even if its row is still stored.
                If mail Is Nothing AndAlso Not _deleted.Contains(id) Then mail = GetMails(context, Function(s) s.MailUID = id).FirstOrDefault

                Return mail
            End Using
        End Function

        Public Function GetMails(ids As IEnumerable(Of Guid)) As IList(Of Mail) Implements IMailsRepository.GetMails
            Using context = _contextFactory.Invoke().SetAsReadOnly()
                context.Database.Connection.Open()

                Dim mails = _new.Union(_changed)
                ' Ids served from memory or staged for deletion; the database query excludes them
                ' so no stored version appears beside or instead of the staged one.
                Dim mailIds = mails.Select(Function(m) m.Id).Concat(_deleted)

                Dim query As Expressions.Expression(Of Func(Of Lorvator.DataModels.HumanResources.Mails, Boolean)) = Function(s) Not mailIds.Contains(s.MailUID)

                ' Example: for ids {A, B, C} with A changed and B deleted, the database supplies
                ' only C and staging supplies A, so B is absent.
                Return GetMails(context, query.AndAlso(Function(s) ids.Contains(s.MailUID))).Union(mails.Where(Function(s) ids.Contains(s.Id))).ToList
            End Using
        End Function

        Public Function GetMails(linkTyp As MailLinkTypen, linkId As Guid) As IList(Of Mail) Implements IMailsRepository.GetMails
            Using context = _contextFactory.Invoke().SetAsReadOnly()
                context.Database.Connection.Open()

                Dim mails = _new.Union(_changed)
                Dim mailIds = mails.Select(Function(m) m.Id).Concat(_deleted)

                Dim query As Expressions.Expression(Of Func(Of Lorvator.DataModels.HumanResources.Mails, Boolean)) = Function(s) Not mailIds.Contains(s.MailUID)

                ' Same merge as the id overload, filtered by link type and link id on both the
                ' stored rows and the staged mails.
                Return GetMails(context, query.AndAlso(Function(s) s.LinkTyp = linkTyp AndAlso
                                                                  s.LinkUID = linkId)).Union(mails.Where(Function(s) s.LinkTyp = linkTyp AndAlso s.LinkId = linkId)).ToList
            End Using
        End Function

        Private Function GetMails(context As Entities, query As Expressions.Expression(Of Func(Of Lorvator.DataModels.HumanResources.Mails, Boolean))) As IList(Of Mail)
            ' The first ToList pulls the rows into memory so the Mail initializer and
            ' GetAddressesFromString run outside the database query. The final ToList fixes the
            ' Mail instances, so the name updates in SetMailInformations stay on the returned
            ' objects instead of being lost on a re-enumeration.
            Dim mails = context.MailsSet.Where(query).ToList.
                    Select(Function(s) New Mail With {
                                .BlindCarbonCopy = GetAddressesFromString(s.BCC),
                                .CarbonCopy = GetAddressesFromString(s.CC),
                                .CategoryId = s.KategorieUID,
                                .CreatedAt = s.ErstelltAm,
                                .CreatorId = s.ErstellerUID,
                                .Direction = s.Richtung,
                                .GroupId = s.GruppeUID,
                                .HTMLBody = s.Text,
                                .Id = s.MailUID,
                                .LinkId = s.LinkUID,
                                .LinkTyp = s.LinkTyp,
                                .Note = s.Notiz,
                                .ParentId = s.ParentUID,
                                .Receivers = GetAddressesFromString(s.Empfänger),
                                .Sender = s.Absender,
                                .State = s.Status,
                                .Subject = s.Betreff,
                                .Titel = s.Titel,
                                .Visibility = s.Sichtbarkeitslevel}).ToList
            SetMailInformations(context, mails)
            Return mails
        End Function

        Private Sub SetMailInformations(context As Entities, mails As IEnumerable(Of Mail))
            ' Deferred filters over the materialized list; each helper enumerates them twice, once
            ' for the id query and once to assign names.
            Dim mailsWithCategory = mails.Where(Function(s) s.CategoryId.HasValue)
            Dim mailsWithGroup = mails.Where(Function(s) s.GroupId.HasValue)

            Dim categoryIds = mailsWithCategory.Select(Function(s) s.CategoryId.Value)
            Dim groupIds = mailsWithGroup.Select(Function(s) s.GroupId.Value)

            SetCategoryInfos(context, categoryIds, mailsWithCategory)
            SetGroupInfos(context, groupIds, mailsWithGroup)
        End Sub

        Private Sub SetCategoryInfos(context As Entities, categoryIds As IEnumerable(Of Guid), mailsWithCategory As IEnumerable(Of Mail))
            ' One query loads every needed category; a mail whose category is not found keeps its
            ' CategoryName unchanged.
            Dim categories = (From category In context.KategorienSet
                              Where categoryIds.Contains(category.KategorieUID)
                              Select New CategoryData With {.CategoryId = category.KategorieUID, .CategoryName = category.Bezeichnung}).ToDictionary(Function(k) k.CategoryId, Function(v) v)

            Dim categoryInfo As CategoryData = Nothing

            For Each mailWithCategory In mailsWithCategory
                If categories.TryGetValue(mailWithCategory.CategoryId.Value, categoryInfo) Then
                    mailWithCategory.CategoryName = categoryInfo.CategoryName
                End If
            Next
        End Sub

        Private Sub SetGroupInfos(context As Entities, groupIds As IEnumerable(Of Guid), mailsWithGroup As IEnumerable(Of Mail))
            ' One query loads every needed group; a mail whose group is not found keeps its
            ' GroupName unchanged.
            Dim groups = (From group In context.GruppenSet
                          Where groupIds.Contains(group.GruppeUID)
                          Select New GroupData With {.GroupId = group.GruppeUID, .GroupName = group.Bezeichnung}).ToDictionary(Function(k) k.GroupId, Function(v) v)

            Dim groupInfo As GroupData = Nothing

            For Each mailWithGroup In mailsWithGroup
                If groups.TryGetValue(mailWithGroup.GroupId.Value, groupInfo) Then
                    mailWithGroup.GroupName = groupInfo.GroupName
                End If
            Next
        End Sub

        ''' <summary>
        ''' Joins addresses with the separator and limits the length: the first address is always
        ''' kept, and each later one is appended only if the current length plus its own length is
        ''' below 1024, without counting the separator. Example: at 1000 characters a 30-character
        ''' address is skipped (1030), but a later 10-character one is still appended (1010).
        ''' </summary>
        Private Function GetAddressesString(addresses As IEnumerable(Of String)) As String
            If addresses Is Nothing OrElse addresses.Count = 0 Then Return String.Empty
            Dim Str As New StringBuilder

            Str.Append(addresses.FirstOrDefault)

            If addresses.Count > 1 Then
                For i = 1 To addresses.Count - 1
                    If Str.Length + addresses.ElementAtOrDefault(i).Length < 1024 Then
                        Str.Append($"{AddressesSeperator}{addresses.ElementAtOrDefault(i)}")
                    End If
                Next
            End If

            Return Str.ToString
        End Function

        ''' <summary>
        ''' Addresses left out by the length limit in GetAddressesString do not come back here.
        ''' </summary>
        Private Function GetAddressesFromString(addresses As String) As IEnumerable(Of String)
            ' Splits on ";". For example, "a@x;b@y" gives two entries, and an empty string gives
            ' no entries.
            Return addresses.Split({AddressesSeperator}, StringSplitOptions.RemoveEmptyEntries)
        End Function

#End Region 'Private Methods

#Region "Private Classes"

        ''' <summary>
        ''' Carries a category id and name out of the query so they can be keyed into a dictionary.
        ''' </summary>
        Private Class CategoryData
            Public Property CategoryId As Guid
            Public Property CategoryName As String
        End Class

        ''' <summary>
        ''' Carries a group id and name out of the query so they can be keyed into a dictionary.
        ''' </summary>
        Private Class GroupData
            Public Property GroupId As Guid
            Public Property GroupName As String
        End Class

#End Region 'Private Classes

    End Class
End Namespace
