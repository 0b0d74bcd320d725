Imports Models.Common

Namespace Common

    ''' <summary>
    ''' The member names are bracketed because Property is a Visual Basic keyword.
    ''' </summary>
    Public Interface IPropertyRepository
        ''Aufnahme eines neuen Eintrages in die Datenbank
        Sub Add([property] As [Property])

        ''Löschen eines Eintrages aus der Datenbank
        Sub Delete([property] As [Property])

        ''Kennzeichnung, eines aktuell angewählten Eintrages als "geändert"
        Sub MarkAsChanged([property] As [Property])
        Sub ClearChanges()

        ''Änderungen an der Datenbank speichern
        Sub SaveChanges()

        Function GetProperty(propertyUID As Guid) As [Property]
        ''' <summary>
        ''' Unlike the other list lookups in these files, this one takes no getDeleted flag.
        ''' </summary>
        Function GetProperties() As IEnumerable(Of [Property])
    End Interface

End Namespace
