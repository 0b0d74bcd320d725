Namespace Services
''' <summary>
''' Class allowing to listen to some specific objects to determine when
''' a loading operation is started and completed. 
''' </summary>
Public Class NotificationListenerProvider

    Private _Listener As ILoadingNotificationListener
    Private _objectsToListen As HashSet(Of Object)
    Private _loadingOperations As Int32
    Private _excludedSenders As New List(Of Object)()

    Sub New(listener As ILoadingNotificationListener, objectsToListen As IEnumerable(Of Object))
        If listener Is Nothing Then Throw New ArgumentNullException(NameOf(listener))
        _Listener = listener
        ' A Nothing collection gives an empty set, and duplicate objects collapse into one entry.
        _objectsToListen = New HashSet(Of Object)(If(objectsToListen, New Object() {}))
    End Sub
    Public ReadOnly Property Listener As ILoadingNotificationListener
        Get
            Return _Listener
        End Get
    End Property
    Public Property LoadingOperations As Int32
        Get
            Return _loadingOperations
        End Get
        Set(value As Int32)
            ' Assigning the current count again does nothing, so the listener never gets a
            ' repeated notification.
            If value <> _loadingOperations Then
                Dim wasIsLoading = Me.IsLoading

                _loadingOperations = value

                ' The listener hears only when the count crosses zero. For example, 0→1 reports
                ' True, 1→2 stays silent, and 1→0 reports False. Negative counts also count as not
                ' loading.
                If wasIsLoading <> Me.IsLoading Then
                    Me.Listener?.LoadingStateChanged(Me.IsLoading)
                End If
            End If
        End Set
    End Property
    Private ReadOnly Property IsLoading As Boolean
        Get
            Return _loadingOperations > 0
        End Get
    End Property

    ''' <summary>
    ''' Checks if the object is one of the objects subscribed for loading
    ''' notifications.
    ''' </summary>
    ''' <param name="obj">Object to be checked</param>
    ''' <param name="excluded">
    ''' Flag deciding if excluded should be checked as well or not. When the 
    ''' flag is false (default excluded should not be checked) object added as 
    ''' excluded will return as false. When the flag is true (excluded should be 
    ''' checked as well) excluded object will return as true. 
    ''' </param>
    Public Function IsListeningTo(obj As Object, Optional excluded As Boolean = False) As Boolean
        ' Listened objects return True whatever the excluded flag is.
        If _objectsToListen.Contains(obj) Then
            Return True
        End If

        If excluded AndAlso _excludedSenders.Contains(obj) Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Ignores specific objects. Marks objects in collection as excluded
    ''' and removes them from objects provided for further listening.
    ''' </summary>
    ''' <param name="senders">
    ''' Collection of objects that should be ignored.
    ''' </param>
    Public Sub ExcludeSender(senders As IEnumerable(Of Object))
        ' Removal comes first, so excluded objects stop matching IsListeningTo unless the excluded
        ' flag is True. The senders collection is enumerated twice.
        _objectsToListen.RemoveWhere(Function(s) senders.Contains(s))
        _excludedSenders.AddRange(senders)
    End Sub
End Class
End Namespace
