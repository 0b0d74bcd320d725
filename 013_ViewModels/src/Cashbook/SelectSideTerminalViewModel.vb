Imports ExtensionMethods
Imports Models.Cashbook
Imports Models.Repositories
Imports ViewModels.Services

Namespace Cashbook
    ''' <summary>
    ''' Erzeugt ein ViewModel zur Auswahl einer Nebenkasse
    ''' </summary>
    Partial Public Class SelectSideTerminalViewModel
        Inherits ViewModelBase

        Private _repository As ISideTerminalsRepository
        Private _exceptionHandler As IExceptionHandler
        Private _sideTerminals As IEnumerable(Of SideTerminal)
        Private _selectedSideTerminal As SideTerminal


        ''' <summary>
        ''' Erzeugt ein ViewModel zum Auswählen der aktuellen Nebenkasse
        ''' </summary>
        ''' <param name="repository">Repository mit allen Nebenkassen, aus welchem die auswählbaren Nebenkassen geladen werden</param>
        ''' <param name="services">Factory für Services, hier um die Fehlerbehandlung als Serivce zubereitstellen</param>
        Public Sub New(repository As ICashbookUnitOfWork, Optional services As IServicesFactory = Nothing)
            _repository = Me.ArgumentNull(repository).SideTerminals
            ' Without services the handler stays Nothing, and load errors are then dropped without
            ' notice.
            _exceptionHandler = services?.GetExceptionHandler()
        End Sub

        ''' <summary>
        ''' Alle auswählbaren Nebenkassen
        ''' </summary>
        Public Property SideTerminals As IEnumerable(Of SideTerminal)
            Get
                Return _sideTerminals
            End Get
            Set(value As IEnumerable(Of SideTerminal))
                If Not Equals(_sideTerminals, value) Then
                    _sideTerminals = value
                    OnPropertyChanged()
                    ' A new list always selects its first entry, or Nothing when it is empty or
                    ' null, so a selection from the old list never survives a reload.
                    SelectedSideTerminal = value?.FirstOrDefault()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Die ausgewählte Nebenkasse
        ''' </summary>
        Public Property SelectedSideTerminal As SideTerminal
            Get
                Return _selectedSideTerminal
            End Get
            Set(value As SideTerminal)
                If Not Equals(_selectedSideTerminal, value) Then
                    _selectedSideTerminal = value
                    OnPropertyChanged()
                    ' IsSideTerminalSelected has no setter, so bindings only learn of its change
                    ' through this extra notification.
                    OnPropertyChanged(NameOf(IsSideTerminalSelected))
                End If
            End Set
        End Property

        ''' <summary>
        ''' Prüft, ob eine Nebenkasse ausgewählt ist
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property IsSideTerminalSelected As Boolean
            Get
                Return _selectedSideTerminal IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Updatet die auswählbaren Nebenkassen
        ''' </summary>
        ''' <param name="moneyAccounts">Alle Kassen, welche in der Auswahl berücksichtigt werden sollen</param>
        Public Async Function LoadSideTerminals(moneyAccounts As IEnumerable(Of Guid)) As Task
            Try
                IsBusy = True

                ' The query runs in a separate task. Await resumes on the captured context, so the
                ' SideTerminals setter and its notifications run back on the calling thread.
                SideTerminals = Await Task.Factory.StartNew(Function()
                                                                Dim q As DefaultSideTerminalsQuery = New DefaultSideTerminalsQuery(moneyAccounts)

                                                                ' Sorting by Name makes the alphabetically first
                                                                ' terminal the default selection. ToList runs the
                                                                ' query inside the task instead of deferring it to
                                                                ' the caller.
                                                                Return _repository.GetSideTerminals(q).OrderBy(Function(x) x.Name).ToList()
                                                            End Function)
            Catch ex As Exception
                ' On failure SideTerminals and the selection keep their previous values.
                _exceptionHandler?.HandleException("Fehler beim Laden der Nebenkassen", ex, NameOf(LoadSideTerminals))
            Finally
                ' Runs on both success and failure, so IsBusy is never left True.
                IsBusy = False
            End Try
        End Function
    End Class
End Namespace
