' Declares add, delete and change marking for person properties, ClearChanges and SaveChanges, and
' listing person properties without any filter.
Imports Models.Repositories
Namespace EmployeesAdministration.Employee
Public Interface IPersonPropertyRepository
    Sub Add(ByVal personProperty As PersonProperty)
    Sub Delete(ByVal personProperty As PersonProperty)

    Sub MarkAsChanged(ByVal personProperty As PersonProperty)

    Sub ClearChanges()
    Sub SaveChanges()

    Function GetPersonProperties() As IEnumerable(Of PersonProperty)
End Interface
End Namespace
