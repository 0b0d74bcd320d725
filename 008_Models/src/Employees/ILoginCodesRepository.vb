' Declares add, delete and change marking for login codes, ClearChanges, and listing codes for a
' set of employment ids.
Imports Models.Repositories

Namespace Employees
Public Interface ILoginCodesRepository

    Sub Add(ByVal code As LoginCode)

    Sub Delete(ByVal code As LoginCode)

    Sub MarkAsChanged(ByVal code As LoginCode)

    Sub ClearChanges()

    Function GetLoginCodes(ByVal employmentIds As IEnumerable(Of Guid)) As IList(Of LoginCode)
End Interface
End Namespace
