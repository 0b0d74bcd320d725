Imports Models.Common

Namespace Common

    Public Interface ILayoutsRepository
        ''Aufnahme eines neuen Eintrages in die Datenbank
        Sub Add(layout As Layout)

        ''Löschen eines Eintrages aus der Datenbank
        Sub Delete(layout As Layout)

        ''Kennzeichnung, eines aktuell angewählten Eintrages als "geändert"
        Sub MarkAsChanged(layout As Layout)
        Sub ClearChanges()

        ''Änderungen an der Datenbank speichern
        Sub SaveChanges()

        Function GetLayout(layoutUID As Guid) As Layout
        ''' <summary>
        ''' programId is an Integer, unlike the Guid keys used elsewhere. getDeleted defaults to
        ''' False.
        ''' </summary>
        Function GetLayouts(programId As Integer, Optional getDeleted As Boolean = False) As IEnumerable(Of Layout)
    End Interface

End Namespace
