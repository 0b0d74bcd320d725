' Listeners are told of loading state and progress text. The service registers listeners and takes
' start, end and progress calls, each tagged with a sender.
Namespace Services
    Public Interface ILoadingNotificationListener
        Sub LoadingStateChanged(loading As Boolean)
        Sub OnReportProgress(progress As String)
    End Interface

    Public Interface ILoadingNotificationService
        Sub AddListener(listenerProvider As NotificationListenerProvider)
        Sub RemoveListener(listenerProvider As NotificationListenerProvider)
        ''' <summary>
        ''' A listener can be removed either through its provider or directly.
        ''' </summary>
        Sub RemoveListener(listener As ILoadingNotificationListener)

        Sub StartLoading(sender As Object, Optional progress As String = Nothing)
        Sub EndLoading(sender As Object)
        Sub ReportProgress(sender As Object, progress As String)
    End Interface
End Namespace
