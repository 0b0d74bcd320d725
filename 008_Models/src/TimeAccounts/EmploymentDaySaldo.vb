' Holds one numeric balance for an employment on one day.
Namespace TimeAccounts
    Public Class EmploymentDaySaldo
        Public Property Day As DateTime
        Public Property EmploymentId As Guid
        Public Property Saldo As Double

    End Class
End Namespace
