' Shows the active users sorted by login name and checks a typed password for the selected user
' before that user may be used. Choosing a user clears the password, and each password change
' starts a background login check through the login command. The id that check returns is stored,
' and CanUseUser compares it with the selected user. The user load and each login check run on
' worker threads, with BusyOperations raised for their duration. A version counter makes sure
' that, when checks overlap, the latest one started decides the stored id.
Imports System.Collections.Generic
Imports System.Linq
Imports System.Threading.Tasks
Imports Models.Users
Imports ViewModels.Services

Namespace Users

    Partial Public Class SelectUserViewModel
        Inherits ViewModelBase

#Region "Private Fields and ctor"

        Private _repository As IListUsersRepository
        Private _exceptionHandler As IExceptionHandler
        Private _localizationService As IViewModelStringsService

        Private _users As IEnumerable(Of ListUser)

        Private _selectedUser As ListUser
        Private _passwordToTest As String
        Private _loginUserCommand As ILoginUserCommand

        ''' <summary>
        ''' Starts as Guid.Empty and is set only by the newest login check when it finishes, either
        ''' to the returned id or back to Guid.Empty.
        ''' </summary>
        Private _successfullyLoggedInUser As Guid
        ''' <summary>
        ''' Raised once for each check started, so a late result from an older check can be
        ''' recognized and dropped.
        ''' </summary>
        Private _loginCheckVersion As Integer
        ''' <summary>
        ''' Only the repository and login command are required. The exception handler and string
        ''' service may stay Nothing, which LoadUsersAsync allows for through null-conditional
        ''' calls.
        ''' </summary>
        Public Sub New(repository As IListUsersRepository, loginUserCommand As ILoginUserCommand, Optional exceptionHandler As IExceptionHandler = Nothing, Optional localizationService As IViewModelStringsService = Nothing)
            If repository Is Nothing Then Throw New ArgumentNullException(NameOf(repository))
            If loginUserCommand Is Nothing Then Throw New ArgumentNullException(NameOf(loginUserCommand))
            _repository = repository
            _exceptionHandler = exceptionHandler
            _localizationService = localizationService
            _loginUserCommand = loginUserCommand
        End Sub

#End Region

#Region "Public Properties"

        Public Property Users() As IEnumerable(Of ListUser)
            Get
                Return _users
            End Get
            Private Set(ByVal value As IEnumerable(Of ListUser))
                ' Object.Equals compares list instances by reference here, so each load that
                ' returns a new list raises the notification.
                If Not Object.Equals(_users, value) Then
                    _users = value
                    OnPropertyChanged("Users")
                End If
            End Set
        End Property

        Public Property SelectedUser() As ListUser
            Get
                Return _selectedUser
            End Get
            Set(ByVal value As ListUser)
                ' If the password is already empty, the reset below changes nothing and no check
                ' starts for the newly selected user.
                If Not Object.Equals(_selectedUser, value) Then
                    _selectedUser = value
                    OnPropertyChanged("SelectedUser")
                    OnPropertyChanged("IsUserSelected")
                    OnPropertyChanged("CanUseUser")
                    'setting entered password to empty so user must type it manually each time
                    PasswordToTest = String.Empty
                End If
            End Set
        End Property

        Public ReadOnly Property IsUserSelected() As Boolean
            Get
                Return _selectedUser IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property CanUseUser() As Boolean
            Get
                ' Reads only the stored result of a finished check, so while a newer check runs it
                ' can still show the outcome of an earlier password.
                Return SelectedUser IsNot Nothing AndAlso _successfullyLoggedInUser = _selectedUser.UserId
            End Get
        End Property

        Public Property PasswordToTest() As String
            Get
                Return _passwordToTest
            End Get
            Set(ByVal value As String)
                If Not String.Equals(_passwordToTest, value) Then
                    _passwordToTest = value
                    OnPropertyChanged("PasswordToTest")
                    TryUserLogin()
                End If
            End Set
        End Property

#End Region

#Region "Private Methods and events"
        Private Function GetLoggedInUser() As User
            Return _loginUserCommand.GetUserInformation(_selectedUser.LoginName, _passwordToTest)
        End Function

        Private Function LoadUsersFromRepository() As List(Of ListUser)
            Return _repository.GetActiveUsers().OrderBy(Function(x) x.LoginName).ToList()
        End Function

        Private Async Sub TryUserLogin()
            ' With no selection, no check runs, so BusyOperations and CanUseUser stay untouched.
            If _selectedUser Is Nothing Then Return
            ' Example: checks 3 and 4 overlap. If check 3 finishes last, it sees 3 <> 4 and leaves
            ' the id set by check 4.
            _loginCheckVersion += 1
            Dim version As Integer = _loginCheckVersion
            BusyOperations += 1
            Try
                ' GetLoggedInUser reads the selected user and password on a worker thread when it
                ' runs. A null result or any exception counts as a failed login and clears the
                ' logged-in id. Only the most recently started check updates the logged-in id.
                Dim loggedInUser As User = Await Task.Factory.StartNew(AddressOf GetLoggedInUser)
                If version = _loginCheckVersion Then _successfullyLoggedInUser = If(loggedInUser Is Nothing, Guid.Empty, loggedInUser.UserUID)
            Catch ex As Exception
                If version = _loginCheckVersion Then _successfullyLoggedInUser = Guid.Empty
            Finally
                BusyOperations -= 1
                ' Raised after every check, including superseded ones.
                OnPropertyChanged("CanUseUser")
            End Try
        End Sub
#End Region

#Region "Public Methods"

        Public Async Function LoadUsersAsync() As Task
            BusyOperations += 1
            Try
                ' Users is assigned after the await. If loading fails, it keeps its earlier value.
                Users = Await Task.Factory.StartNew(AddressOf LoadUsersFromRepository)
            Catch ex As Exception
                ' With no handler the error is silently dropped. With no string service the
                ' message passed is Nothing.
                _exceptionHandler?.HandleException(_localizationService?.ErrorLoadingData, ex, NameOf(LoadUsersAsync))
            Finally
                BusyOperations -= 1
            End Try
        End Function

#End Region

    End Class

End Namespace
