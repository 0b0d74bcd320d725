' Three Guid sequences, for businesses, departments and states, held as filter criteria.
Namespace CustomerManagement
Public Class ContractCustomerFilter

  Public Property Businesses As IEnumerable(Of System.Guid)
  Public Property Departments As IEnumerable(Of System.Guid)
  Public Property States As IEnumerable(Of System.Guid)

End Class
End Namespace
