Namespace CustomerManagement
    ''' <summary>
    ''' One entry of a licence key.
    ''' </summary>
    Public Class LicenseEntry
        Public Property LicenseEntryUID As Guid
        Public Property LicenseKeyUID As Guid
        Public Property CompanyId As Integer
        Public Property UserId As Integer
        Public Property Title As String
    End Class
End Namespace
