Namespace Absences
    ''' <summary>
    ''' Interface für einen Befehl zum Bearbeiten einer Abwesenheit
    ''' </summary>
    Public Interface IEditAbsenceCommand

        ''' <summary>
        ''' Only a Boolean comes back; the edited data must be read again.
        ''' </summary>
        Function EditAbsence(id As Guid) As Boolean

    End Interface
End Namespace
