Namespace CustomerManagement
  ''' <summary>
  ''' The systems of the customers; SystemGroupings are the ways its list is grouped.
  ''' </summary>
  Partial Public Class CustomerSystemsViewModel

    Public Enum SystemGroupings
      Address
      State
    End Enum

  End Class
End Namespace
