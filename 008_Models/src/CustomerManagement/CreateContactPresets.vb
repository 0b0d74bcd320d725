' Carries a required customer Guid and an optional Id.
Namespace CustomerManagement
    Public Class CreateContactPresets
        Public CustomerId As Guid
        Public Id As Guid?
    End Class
End Namespace
