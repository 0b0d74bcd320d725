Imports Models.Common.Collections
Imports Models.TaskManagement

Namespace Tasks
    ''' <summary>
    ''' Exposes task history entries for binding, keeping the history entry repository taken from
    ''' the supplied data component and an optional services factory; Entries starts empty and
    ''' reports a change only when it is replaced by a different collection.
    ''' </summary>
    Public Class TaskHistoriesViewModel
        Inherits AutoSaveViewModelBase

        Private _repository As ITaskHistoryEntriesRepository
        Private _services As Services.IServicesFactory

        ''' <summary>
        ''' Throws ArgumentNullException when either repository or its TaskHistoryEntries is
        ''' Nothing, so _repository is never Nothing afterwards; services may stay Nothing.
        ''' </summary>
        Sub New(repository As ITaskHistoryEntriesDataComponent, Optional services As Services.IServicesFactory = Nothing)

            ' The null-conditional yields Nothing when repository itself is Nothing, so this
            ' single test covers both cases.
            If repository?.TaskHistoryEntries Is Nothing Then
                Throw New ArgumentNullException(NameOf(repository))
            End If

            Me._repository = repository.TaskHistoryEntries
            Me._services = services

        End Sub

        ''' <summary>
        ''' Starts as an empty collection, so Entries is not Nothing until a caller assigns Nothing.
        ''' </summary>
        Private _entries As New ObservableCollection(Of TaskHistoryEntry)
        Property Entries As ObservableCollection(Of TaskHistoryEntry)
            Get
                Return _entries
            End Get
            Set
                ' Assigning the instance already held raises no notification, and adding or
                ' removing items does not pass through this setter.
                If Not Equals(_entries, value) Then
                    _entries = value
                    OnPropertyChanged()
                End If
            End Set
        End Property
    End Class
End Namespace
