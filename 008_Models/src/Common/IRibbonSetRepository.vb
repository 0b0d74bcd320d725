Imports Models.Common

Namespace Common

    Public Interface IRibbonSetRepository
        ''Aufnahme eines neuen Eintrages in die Datenbank
        Sub Add(ribbonSet As RibbonSet)

        ''Löschen eines Eintrages aus der Datenbank
        Sub Delete(ribbonSet As RibbonSet)

        ''Kennzeichnung, eines aktuell angewählten Eintrages als "geändert"
        Sub MarkAsChanged(ribbonSet As RibbonSet)

        Sub ClearChanges()

        ''Änderungen an der Datenbank speichern
        Sub SaveChanges()

        Function GetRibbonSet(id As Guid) As RibbonSet
        ''' <summary>
        ''' Filters by role and user together. Both are required Guids with no optional default.
        ''' </summary>
        Function GetRibbonSets(roleUID As Guid, userUID As Guid) As IEnumerable(Of RibbonSet)
    End Interface

End Namespace
