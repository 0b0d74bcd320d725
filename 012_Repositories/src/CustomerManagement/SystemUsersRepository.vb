Imports Models.CustomerManagement
Imports DynamicInterfaceProxy.DynamicInterfaceProxies
Imports Lorvator.DataModels.HumanResources
Imports System.Data.Entity
Imports StringMethods
Imports ExtensionMethods

Namespace CustomerManagement
  ''' <summary>
  '''   Repository for <see cref="CustomerSystemUser"></see>
  ''' </summary>
  Public Class SystemUsersRepository
     Implements ISystemUsersRepository

#Region "Fields"

    ''' <summary>
    '''   The method which creates the context to the database
    ''' </summary>
    Private ReadOnly _contextFactory As Func(Of Entities)

    ''' <summary>
    '''   Property changed users
    ''' </summary>
    Private ReadOnly _changedUsers As New HashSet(Of CustomerSystemUser)

    ''' <summary>
    '''   Deleted users
    ''' </summary>
    Private ReadOnly _deletedUsers As New HashSet(Of Guid)

    ''' <summary>
    '''   New users
    ''' </summary>
    Private ReadOnly _newUsers As New HashSet(Of CustomerSystemUser)

#End Region ' Fields

#Region "Constructor"

    ''' <summary>
    ''' The factory is invoked once per read or save, and each context it returns is disposed at the
    ''' end of that operation. Pending changes live only in the three sets on this instance until a
    ''' save.
    ''' </summary>
    Sub New(contextFactory As Func(Of Entities))
      If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))

      _contextFactory = contextFactory
    End Sub

#End Region

#Region "Methods"

    Public Sub Add(user As CustomerSystemUser) Implements ISystemUsersRepository.Add
      ' A user already pending insertion is ignored. Membership follows the equality rules of
      ' CustomerSystemUser, not UserUID.
      If user Is Nothing OrElse _newUsers.Contains(user) Then Return

      _newUsers.Add(user)
    End Sub

    Public Sub Delete(user As CustomerSystemUser) Implements ISystemUsersRepository.Delete
      If user Is Nothing Then Return

      ' Deleting a user that was only added locally cancels the insert and records no delete. A
      ' user from the database is recorded by UserUID instead.
      If _newUsers.Contains(user) Then
        _newUsers.Remove(user)
      Else
        _deletedUsers.Add(user.UserUID)
      End If

      ' Removing the user from the changed set ensures its edits are neither written nor returned
      ' by GetUser.
      _changedUsers.Remove(user)
    End Sub

    Public Sub DeleteRange(users As IEnumerable(Of CustomerSystemUser)) Implements ISystemUsersRepository.DeleteRange
      If users Is Nothing Then Return

      For Each user As CustomerSystemUser In users
        Delete(user)
      Next
    End Sub

    Public Sub MarkAsChanged(user As CustomerSystemUser) Implements ISystemUsersRepository.MarkAsChanged
      If user Is Nothing OrElse _changedUsers.Contains(user) Then Return

      _changedUsers.Add(user)
    End Sub

    Public Function GetUser(id As Guid) As CustomerSystemUser Implements ISystemUsersRepository.GetUser
      ' The lookup order is changed users, then new users, then the database. A pending edit
      ' therefore wins over the stored row, and an id pending deletion never reaches the database
      ' query.
      Dim result As CustomerSystemUser = _changedUsers.FirstOrDefault(Function(x) x.UserUID = id)

      If result Is Nothing Then result = _newUsers.FirstOrDefault(Function(x) x.UserUID = id)

      If result Is Nothing AndAlso Not _deletedUsers.Contains(id) Then
        Using context As Entities = _contextFactory()
          ' FirstOrDefault executes the projected query here, inside the Using, while the context
          ' is still open.
          result = GetUsers(context).FirstOrDefault(Function(x) x.UserUID = id)
        End Using
      End If

      Return result
    End Function

    Public Function GetUsers(systemIds As IEnumerable(Of Guid)) As IEnumerable(Of CustomerSystemUser) Implements ISystemUsersRepository.GetUsers
      Dim users As List(Of CustomerSystemUser)

      'We need to handle the case where systemIds equals Nothing.
      If systemIds Is Nothing Then
        ' A Nothing argument yields an empty array rather than an exception.
        Return New CustomerSystemUser() {}
      End If

      Using context As Entities = _contextFactory()
        context.SetAsReadOnly()

        ' Changed users are excluded from the database rows so their in-memory versions replace
        ' them. Deleted ids are excluded so they disappear.
        Dim excludedUserIds = _changedUsers.Select(Function(x) x.UserUID).Union(_deletedUsers)

        ' ToList materialises the query before the context is disposed. Example: the database
        ' holds A and B for system S, A is changed, B is deleted and C is new for S. The database
        ' part returns nothing, and the line below adds A and C.
        users = GetUsers(context).
            Where(Function(x) systemIds.Contains(x.SystemUID) AndAlso
                              Not excludedUserIds.Contains(x.UserUID)).
            ToList

        ' Union merges a user that sits in both the changed and the new set into one entry. The
        ' deleted-id filter drops any pending-deleted user from the local sets as well.
        users.AddRange(_changedUsers.Union(_newUsers).Where(Function(x) systemIds.Contains(x.SystemUID) AndAlso
                                                                        Not _deletedUsers.Contains(x.UserUID)))
      End Using
      Return users
    End Function

    ''' <summary>
    '''   Creates a query to get all users.
    ''' </summary>
    ''' <param name="context"></param>
    ''' <returns></returns>
    Private Function GetUsers(context As Entities) As IQueryable(Of CustomerSystemUser)
      ' The result is an unexecuted query, so it must be enumerated before the context passed in
      ' is disposed.
      Return context.SystemUserSet.Select(
        Function(x) New CustomerSystemUser With {
                            .IsAdmin = x.IstAdmin,
                            .IsAutologonUser = x.IstAutologonUser,
                            .IsProgramUser = x.IstProgrammUser,
                            .Note = x.Notiz,
                            .Password = x.Passwort,
                            .SystemUID = x.SystemUID,
                            .Username = x.Username,
                            .UserUID = x.UserUID
                            })
    End Function

    ''' <summary>
    ''' This discards every pending change without touching the database.
    ''' </summary>
    Public Sub ClearChanges() Implements ISystemUsersRepository.ClearChanges
      _changedUsers.Clear()
      _deletedUsers.Clear()
      _newUsers.Clear()
    End Sub

    Public Sub SaveChanges() Implements ISystemUsersRepository.SaveChanges
      ' Pending sets are cleared only after context.SaveChanges succeeds. If it throws, the sets
      ' stay intact and a later save can retry the same changes.
      Using context As Entities = _contextFactory.Invoke
        context.Database.Connection.Open()
        SaveChanges(context)
        context.SaveChanges()
        ClearChanges()
      End Using
    End Sub

    ''' <summary>
    ''' This overload stages changes into a caller-supplied context without saving it or clearing
    ''' the pending sets. It applies changes first, then deletes, then inserts.
    ''' </summary>
    Public Sub SaveChanges(context As Entities)
      If _changedUsers.Count > 0 Then SaveChangedUsers(context)
      If _deletedUsers.Count > 0 Then SaveDeletedUsers(context)
      If _newUsers.Count > 0 Then SaveNewUsers(context)
    End Sub

    Private Sub SaveChangedUsers(context As Entities)
      'Create a lookup table for all changed users
      Dim changedUserIds = _changedUsers.Select(Function(x) x.UserUID)

      ' Only the changed UserUIDs are loaded, keyed for lookup. A changed user with no stored row
      ' is skipped silently.
      Dim users As Dictionary(Of Guid, SystemUser) =
          context.SystemUserSet.Where(Function(x) changedUserIds.Contains(x.UserUID)).
                                ToDictionary(Function(x) x.UserUID, Function(x) x)

      Dim user As SystemUser = Nothing

      For Each changedUser As CustomerSystemUser In _changedUsers
        If users.TryGetValue(changedUser.UserUID, user) Then
          user.IstAdmin = changedUser.IsAdmin
          user.IstAutologonUser = changedUser.IsAutologonUser
          user.IstProgrammUser = changedUser.IsProgramUser
          user.Notiz = changedUser.Note
          user.Passwort = changedUser.Password
          user.SystemUID = changedUser.SystemUID
          user.Username = changedUser.Username
          ' This writes back the same key value that was used for the lookup.
          user.UserUID = changedUser.UserUID
        End If
      Next
    End Sub

    Private Sub SaveDeletedUsers(context As Entities)
      ' The rows are loaded and tracked first because RemoveRange works on entities, not on ids.
      context.SystemUserSet.RemoveRange(
          context.SystemUserSet.Where(Function(x) _deletedUsers.Contains(x.UserUID)).ToList)
    End Sub

    ''' <summary>
    ''' The new entities are built from the pending users with the same field mapping as the read
    ''' projection, only reversed. AddRange enumerates the lazy Select immediately.
    ''' </summary>
    Private Sub SaveNewUsers(context As Entities)
      'Add the new users to db
      context.SystemUserSet.AddRange(
        _newUsers.Select(Function(x) New SystemUser With {
                            .IstAdmin = x.IsAdmin,
                            .IstAutologonUser = x.IsAutologonUser,
                            .IstProgrammUser = x.IsProgramUser,
                            .Notiz = x.Note,
                            .Passwort = x.Password,
                            .SystemUID = x.SystemUID,
                            .Username = x.Username,
                            .UserUID = x.UserUID
                            }))
    End Sub

#End Region

  End Class
End Namespace
