Namespace Events
Public Class EventCreationPresets
    ''' <summary>
    ''' Each field is nullable, so a preset can leave it unset.
    ''' </summary>
    Public Id As Guid?

    Public EndTime As DateTime?
    Public StartTime As DateTime?
    ''' <summary>
    ''' Vorselektierte Bearbeiter für die neue Veranstaltung (Detail-Ansicht)
    ''' </summary>
    Public Editors As IEnumerable(Of Guid)

End Class
End Namespace
