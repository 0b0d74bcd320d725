' Buffers user additions, edits and deletions in memory and writes them to the database as one
' unit of work. Each read or save takes a fresh context from the injected factory and disposes it
' afterwards. GetUser looks in the pending changed and new sets before querying the table, where
' rows are projected into User objects. SaveChanges stages buffered edits, then deletions, then
' inserts on one context, commits, and only then empties the buffers. The overload that takes a
' context lets a caller stage the same work inside its own context and commit it there.
Imports System.Data.Entity
Imports DM = Lorvator.DataModels.HumanResources
Imports Models.Organization
Imports System.Runtime.CompilerServices

Namespace Organization

    Public Class UsersRepository
        Implements IUsersRepository

        ''' <summary>
        ''' The factory is required because it is invoked once per database read or save, so no
        ''' context outlives a single operation.
        ''' </summary>
        Public Sub New(contextFactory As Func(Of DM.Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
            _contextFactory = contextFactory
        End Sub

        Private _contextFactory As Func(Of DM.Entities)

        ''' <summary>
        ''' These sets hold pending work until a save or ClearChanges. Deletions keep only the id
        ''' because rows are removed by key.
        ''' </summary>
        Private _changedUsers As New HashSet(Of User)()
        Private _deletedUsers As New HashSet(Of Guid)()
        Private _newUsers As New HashSet(Of User)()

        Public Sub Add(user As User) Implements IUsersRepository.Add
            If user Is Nothing OrElse _newUsers.Contains(user) Then Return
            _newUsers.Add(user)
        End Sub

        Public Sub Delete(user As User) Implements IUsersRepository.Delete
            If user Is Nothing Then Return

            ' A user that is added and then deleted before saving only leaves the new set. Neither
            ' an insert nor a delete reaches the database for it. Otherwise its id is queued for
            ' removal.
            If _newUsers.Contains(user) Then
                _newUsers.Remove(user)
            Else
                _deletedUsers.Add(user.UserUID)
            End If

            ' Dropping the user from the changed set stops SaveChangedUsers from writing to a row
            ' that is about to be removed.
            _changedUsers.Remove(user)
        End Sub

        Public Sub MarkAsChanged(user As User) Implements IUsersRepository.MarkAsChanged
            ' Marking a user that is still in the new set has no effect on the database.
            ' SaveChangedUsers finds no existing row for it, and the insert already copies its
            ' current values.
            If user Is Nothing OrElse _changedUsers.Contains(user) Then Return
            _changedUsers.Add(user)
        End Sub

        Public Function GetUser(id As Guid) As User Implements IUsersRepository.GetUser
            ' Pending objects take precedence, so callers see their unsaved edits on the same
            ' instance. Both sets are searched linearly by UserUID.
            Dim user As User = _changedUsers.FirstOrDefault(Function(x) x.UserUID = id)
            If user Is Nothing Then user = _newUsers.FirstOrDefault(Function(x) x.UserUID = id)
            If user Is Nothing Then
                ' A short-lived context runs the projection filtered by id and returns Nothing
                ' when no row matches. Queued deletion ids are not consulted here, so a user
                ' pending deletion is still returned from the database.
                Using db = _contextFactory.Invoke
                    user = GetUsers(db).FirstOrDefault(Function(x) x.UserUID = id)
                End Using
            End If
            Return user
        End Function

        ''' <summary>
        ''' The Select is translated to SQL. The resulting User objects are not tracked entities, so
        ''' editing them changes nothing until MarkAsChanged and SaveChanges are called.
        ''' </summary>
        Private Function GetUsers(context As DM.Entities) As IQueryable(Of User)
            Return context.FST_BenutzerSet.Select(
                Function(x) New Models.Organization.User With {
                    .DefaultLayoutUIDCashbook = x.KBStandardlayoutUID,
                    .DefaultLayoutUIDOffice = x.DPStandardlayoutUID,
                    .DefaultLayoutUIDTerminal = x.AHStandardlayoutUID,
                    .DefaultPlanningViewUID = x.PlanungsstandardansichtUID,
                    .DefaultRibbonUIDOffice = x.StandardRibbonOfficeUID,
                    .Email = x.Email,
                    .EmploymentUID = x.BeschäftigungUID,
                    .FirstName = x.Vorname,
                    .Height = x.Height,
                    .IsActive = x.Aktiv,
                    .IsDeleted = x.Storno,
                    .IsMaximized = x.Maximized,
                    .IsSystemUser = x.Systembenutzer,
                    .LastName = x.Nachname,
                    .Left = x.Left,
                    .Nickname = x.Rufname,
                    .Password = x.Passwort,
                    .PasswordAlternative = x.PasswortAlternativ,
                    .Screen = x.Screen,
                    .Shortname = x.Kürzel,
                    .SMS = x.SMS,
                    .TelefoneCompany = x.TelefonFirma,
                    .TelefoneMobile = x.TelefonMobil,
                    .Top = x.Top,
                    .Type = x.UserTyp,
                    .Username = x.Anmeldename,
                    .UserUID = x.BenutzerUID,
                    .ValidFrom = x.GültigAb,
                    .ValidTo = x.GültigBis,
                    .Width = x.Width
                }
            )
        End Function

        Public Sub ClearChanges() Implements IUsersRepository.ClearChanges
            _changedUsers.Clear()
            _deletedUsers.Clear()
            _newUsers.Clear()
        End Sub

        Public Sub SaveChanges() Implements IUsersRepository.SaveChanges
            ' With nothing pending, no context is created at all.
            If _changedUsers.Count = 0 AndAlso _deletedUsers.Count = 0 AndAlso _newUsers.Count = 0 Then Return

            Using db = _contextFactory.Invoke
                ' Opening the connection explicitly keeps one connection for the lookup queries
                ' and the final commit.
                db.Database.Connection.Open()

                SaveChanges(db)
                db.SaveChanges()
                ' The buffers are cleared only after the commit returns. If db.SaveChanges throws,
                ' the pending work is kept.
                ClearChanges()
            End Using
        End Sub

        ''' <summary>
        ''' Stages the pending work on the given context without committing it or clearing the
        ''' buffers. The caller must call context.SaveChanges and then ClearChanges, or the same
        ''' work would be staged again later.
        ''' </summary>
        Public Sub SaveChanges(context As DM.Entities)
            If _changedUsers.Count > 0 Then SaveChangedUsers(context)
            If _deletedUsers.Count > 0 Then SaveDeletedUsers(context)
            If _newUsers.Count > 0 Then SaveNewUsers(context)
        End Sub

        Private Sub SaveChangedUsers(context As DM.Entities)
            ' ids stays a lazy sequence that the query below turns into an IN filter. All existing
            ' rows load in one round trip.
            Dim ids = _changedUsers.Select(Function(x) x.UserUID)
            ' The loaded entities are tracked by the context, so the property assignments below
            ' are written as updates on commit.
            Dim existingUsers = context.FST_BenutzerSet.Where(Function(x) ids.Contains(x.BenutzerUID)).ToDictionary(Function(x) x.BenutzerUID, Function(x) x)

            Dim detachedUser As DM.FST_Benutzer = Nothing

            For Each user In _changedUsers
                ' Users whose row no longer exists are skipped without error. BenutzerUID is not
                ' assigned because it is the lookup key.
                If existingUsers.TryGetValue(user.UserUID, detachedUser) Then
                    detachedUser.AHStandardlayoutUID = user.DefaultLayoutUIDTerminal
                    detachedUser.Aktiv = user.IsActive
                    detachedUser.Anmeldename = user.Username
                    detachedUser.BeschäftigungUID = user.EmploymentUID
                    detachedUser.DPStandardlayoutUID = user.DefaultLayoutUIDOffice
                    detachedUser.Email = user.Email
                    detachedUser.GültigAb = user.ValidFrom
                    detachedUser.GültigBis = user.ValidTo
                    detachedUser.Height = user.Height
                    detachedUser.KBStandardlayoutUID = user.DefaultLayoutUIDCashbook
                    detachedUser.Kürzel = user.Shortname
                    detachedUser.Left = user.Left
                    detachedUser.Maximized = user.IsMaximized
                    detachedUser.Nachname = user.LastName
                    detachedUser.Passwort = user.Password
                    detachedUser.PasswortAlternativ = user.PasswordAlternative
                    detachedUser.PlanungsstandardansichtUID = user.DefaultPlanningViewUID
                    detachedUser.Rufname = user.Nickname
                    detachedUser.Screen = user.Screen
                    detachedUser.SMS = user.SMS
                    detachedUser.StandardRibbonOfficeUID = user.DefaultRibbonUIDOffice
                    detachedUser.Storno = user.IsDeleted
                    detachedUser.Systembenutzer = user.IsSystemUser
                    detachedUser.TelefonFirma = user.TelefoneCompany
                    detachedUser.TelefonMobil = user.TelefoneMobile
                    detachedUser.Top = user.Top
                    detachedUser.UserTyp = user.Type
                    detachedUser.Vorname = user.FirstName
                    detachedUser.Width = user.Width
                End If
            Next
        End Sub

        Private Sub SaveDeletedUsers(context As DM.Entities)
            ' The matching rows are loaded first and then marked for removal. Queued ids with no
            ' row are simply ignored.
            context.FST_BenutzerSet.RemoveRange(
                context.FST_BenutzerSet.
                    Where(Function(x) _deletedUsers.Contains(x.BenutzerUID)).
                    ToList)
        End Sub

        Private Sub SaveNewUsers(context As DM.Entities)
            ' The Select is lazy. AddRange enumerates it once, creating one new entity per pending
            ' user with UserUID as its BenutzerUID.
            Dim newEntities = _newUsers.Select(
                Function(x) New DM.FST_Benutzer With {
                    .AHStandardlayoutUID = x.DefaultLayoutUIDTerminal,
                    .Aktiv = x.IsActive,
                    .Anmeldename = x.Username,
                    .BenutzerUID = x.UserUID,
                    .BeschäftigungUID = x.EmploymentUID,
                    .DPStandardlayoutUID = x.DefaultLayoutUIDOffice,
                    .Email = x.Email,
                    .GültigAb = x.ValidFrom,
                    .GültigBis = x.ValidTo,
                    .Height = x.Height,
                    .KBStandardlayoutUID = x.DefaultLayoutUIDCashbook,
                    .Kürzel = x.Shortname,
                    .Left = x.Left,
                    .Maximized = x.IsMaximized,
                    .Nachname = x.LastName,
                    .Passwort = x.Password,
                    .PasswortAlternativ = x.PasswordAlternative,
                    .PlanungsstandardansichtUID = x.DefaultPlanningViewUID,
                    .Rufname = x.Nickname,
                    .Screen = x.Screen,
                    .SMS = x.SMS,
                    .StandardRibbonOfficeUID = x.DefaultRibbonUIDOffice,
                    .Storno = x.IsDeleted,
                    .Systembenutzer = x.IsSystemUser,
                    .TelefonFirma = x.TelefoneCompany,
                    .TelefonMobil = x.TelefoneMobile,
                    .Top = x.Top,
                    .UserTyp = x.Type,
                    .Vorname = x.FirstName,
                    .Width = x.Width
                })
            context.FST_BenutzerSet.AddRange(newEntities)
        End Sub

    End Class

End Namespace
