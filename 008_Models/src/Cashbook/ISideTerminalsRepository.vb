Imports Models.Repositories

Namespace Cashbook
    Public Interface ISideTerminalsRepository
        Sub Add(ByVal terminal As SideTerminal)
        Sub Delete(ByVal terminal As SideTerminal)
        Sub MarkAsChanged(ByVal terminal As SideTerminal)
        ''' <summary>
        ''' Löscht alle Änderungen des Repositories
        ''' </summary>
        Sub ClearChanges()

        ''' <summary>
        ''' Speichert alle Änderungen des Repositories, indem diese in die Datenbank Übertragen werden.
        ''' </summary>
        Sub SaveChanges()

        ''' <summary>
        ''' The IQuery is the only way to read terminals; there is no single-UID lookup.
        ''' </summary>
        Function GetSideTerminals(ByVal query As IQuery(Of SideTerminal)) As IEnumerable(Of SideTerminal)


    End Interface
End Namespace
