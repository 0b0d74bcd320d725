Imports Lorvator.DataModels.HumanResources
Imports Models.Users

Namespace Users
    ''' <summary>
    ''' The users that may sign in: active and not cancelled, read fresh on every call.
    ''' </summary>
    <RepositoryComponent>
    Public Class ListUsersRepository
        Implements IListUsersRepository

        ''' <summary>
        ''' Set only in the constructor, which rejects Nothing; each call gets a new context from
        ''' it.
        ''' </summary>
        Private _contextFactory As Func(Of Entities)

        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))
            _contextFactory = contextFactory
        End Sub

        Public Function GetActiveUsers() As IEnumerable(Of ListUser) Implements IListUsersRepository.GetActiveUsers
            Using context = _contextFactory()
                context.SetAsReadOnly()
                ' A user must have Aktiv true and Storno false. ToList runs the query before the
                ' context is disposed, so callers get a plain list. Passwort is copied as stored.
                Return (From x In context.FST_BenutzerSet
                        Where x.Aktiv AndAlso Not x.Storno
                        Select New ListUser With {.UserId = x.BenutzerUID, .IsSystemUser = x.Systembenutzer, .LoginName = x.Anmeldename, .Password = x.Passwort}).ToList()
            End Using
        End Function
    End Class
End Namespace
