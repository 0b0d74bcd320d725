Imports Models.Repositories

Namespace Cashbook
    Public Interface IDenominationsRepository
        Sub Add(ByVal denomination As Denomination)
        Sub Delete(ByVal denomination As Denomination)
        Sub MarkAsChanged(ByVal denomination As Denomination)
        ''' <summary>
        ''' Löscht alle Änderungen des Repositories
        ''' </summary>
        Sub ClearChanges()

        ''' <summary>
        ''' Speichert alle Änderungen des Repositories, indem diese in die Datenbank Übertragen werden.
        ''' </summary>
        Sub SaveChanges()

        ''' <summary>
        ''' Selection is left entirely to the IQuery. There is no lookup by a single UID.
        ''' </summary>
        Function GetDenominations(ByVal query As IQuery(Of Denomination)) As IEnumerable(Of Denomination)
    End Interface
End Namespace
