Namespace Cashbook
    ''' <summary>
    ''' Repository zur Abfrage und Änderung von Zuordnungen.
    ''' </summary>
    ''' <remarks>
    ''' Repository zur Abfrage und Änderung von Zuordnungen.
    ''' </remarks>
    Public Interface IMatchingsRepository
        ''' <summary>
        ''' Fügt eine Zuordnung zum Repository hinzu.
        ''' </summary>
        ''' <param name="matching">Die neue Zuordnung</param>
        Sub Add(ByVal matching As Matching)

        ''' <summary>
        ''' Entfernt eine Zuordnung aus dem Repository.
        ''' </summary>
        ''' <param name="matching">Die zu löschende Zuordnung</param>
        Sub Delete(ByVal matching As Matching)

        ''' <summary>
        ''' Markiert eine Zuordnung als geändert.
        ''' </summary>
        ''' <param name="matching">Die geänderte Zuordnung</param>
        Sub MarkAsChanged(ByVal matching As Matching)

        ''' <summary>
        ''' Löscht die Änderungen.
        ''' </summary>
        Sub ClearChanges()

        ''' <summary>
        ''' Gibt alle Zuordnungen, welche an das angegebene Konto gebunden sind, aus der Datenbank aus.
        ''' </summary>
        ''' <param name="accountId">Das Konto, an welches die Zuordnungen gebunden sind.</param>
        ''' <returns>Die gesuchten Zuordnungen</returns>
        Function GetMoneyAccountMatchingsAsync(ByVal accountId As Guid) As Task(Of IList(Of Matching))

        ''' <summary>
        ''' Gibt alle Zuordnungen, welche an die angegebenen Konten gebunden sind, aus der Datenbank aus.
        ''' </summary>
        ''' <param name="accountIds">Die Konten, an welche die Zuordnungen gebunden sind.</param>
        ''' <returns>Die gesuchten Zuordnungen</returns>
        Function GetMoneyAccountMatchingsAsync(ByVal accountIds As IEnumerable(Of Guid)) As Task(Of IList(Of Matching))
    End Interface
End Namespace
