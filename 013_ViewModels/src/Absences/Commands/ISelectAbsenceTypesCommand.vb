' Looks up absence reasons, leaving out those whose Guid ids are passed in excluded, and returns
' them as a sequence.
Imports System.Collections.Generic
Imports Models.Absences

Namespace Absences.Commands
    Public Interface ISelectAbsenceTypesCommand

        Function GetAbsenceTypes(ByVal excluded As IEnumerable(Of Guid)) As IEnumerable(Of Models.Employees.AbsenceReason)

    End Interface
End Namespace
