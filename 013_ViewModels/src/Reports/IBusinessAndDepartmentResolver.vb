' Gives reports three Guid sequences used as filters, one each for companies, businesses and
' departments.
Namespace Reports
Public Interface IBusinessAndDepartmentResolver

    ReadOnly Property Companies As IEnumerable(Of Guid)

    ReadOnly Property Businesses As IEnumerable(Of Guid)

    ReadOnly Property Departments As IEnumerable(Of Guid)

End Interface
End Namespace
