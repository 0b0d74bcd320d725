' Creates an absence from an AbsenceCreationData object and reports the outcome as a Boolean.
Namespace Absences
    Public Interface ICreateAbsenceCommand

        Function CreateAbsence(data As Models.Absences.AbsenceCreationData) As Boolean

    End Interface
End Namespace
