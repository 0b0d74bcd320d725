Namespace TELDARA
    ''' <summary>
    ''' Überwacht mehrere Werte auf Änderungen.
    ''' <typeparam name="T">Der Typ der zu überwachenden Werte.</typeparam> 
    ''' </summary>
    Public Interface IObserver(Of T)
        Inherits IDisposable

        ''' <summary>
        ''' Setzt die Werte, auf die die Beobachtung erfolgen soll.
        ''' </summary>
        Sub SetItemsToObserve(items As IEnumerable(Of T))

        ''' <summary>
        ''' Wird ausgelöst, wenn sich einer der ausgewählten Werte geändert hat
        ''' </summary>
        Event ItemChanged(sender As Object, e As ItemChangedEventArgs(Of T))
    End Interface
End Namespace
