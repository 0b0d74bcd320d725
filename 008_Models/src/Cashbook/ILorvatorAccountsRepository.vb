Namespace Cashbook
    ''' <summary>
    ''' Stellt die Schnittstelle zur Abfrage und Änderung von Lorvator-Konten dar.
    ''' </summary>
    ''' <remarks>
    ''' Stellt die Schnittstelle zur Abfrage und Änderung von Lorvator-Konten dar.
    ''' </remarks>
    Public Interface ILorvatorAccountsRepository

        ''' <summary>
        ''' Fügt das angegebene Konto zur Datenbank hinzu.
        ''' </summary>
        ''' <param name="account">Das neue Konto</param>
        Sub Add(ByVal account As LorvatorAccount)

        ''' <summary>
        ''' Markiert das angegebene Konto als geändert.
        ''' </summary>
        ''' <param name="account">Das geänderte Konto</param>
        Sub MarkAsChanged(ByVal account As LorvatorAccount)

        ''' <summary>
        ''' Löscht die Änderungen und überträgt sie in die Datenbank.
        ''' </summary>
        Sub SaveChanges()

        ''' <summary>
        ''' Gibt das Konto zurück, welches die angegeben ID besitzt.
        ''' </summary>
        ''' <param name="id">Die ID des gesuchten Kontos</param>
        ''' <returns>Das gesuchte Konto</returns>
        Function GetAccount(ByVal id As Guid) As LorvatorAccount

        ''' <summary>
        ''' Gibt alle Lorvator-Konten zurück.
        ''' </summary>
        Function GetAccounts() As IEnumerable(Of LorvatorAccount)

    End Interface
End Namespace
