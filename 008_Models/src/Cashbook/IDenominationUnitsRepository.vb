Imports Models.Repositories

Namespace Cashbook
    Public Interface IDenominationUnitsRepository
        Sub Add(ByVal unit As DenominationUnit)
        Sub Delete(ByVal unit As DenominationUnit)
        Sub MarkAsChanged(ByVal unit As DenominationUnit)
        ''' <summary>
        ''' Löscht alle Änderungen des Repositories
        ''' </summary>
        Sub ClearChanges()

        ''' <summary>
        ''' Speichert alle Änderungen des Repositories, indem diese in die Datenbank Übertragen werden.
        ''' </summary>
        Sub SaveChanges()


        ''' <summary>
        ''' Selects by a Guid list named denominations rather than by an IQuery, unlike
        ''' IDenominationsRepository.
        ''' </summary>
        Function GetDenominationUnits(ByVal denominations As IEnumerable(Of Guid)) As IEnumerable(Of DenominationUnit)
    End Interface
End Namespace
