' Returns one chosen partner as a Customer and takes no input.
Imports Models.CustomerManagement

Namespace CustomerManagement
    Public Interface ISelectPartnerCommand

        Function GetPartner() As Customer

    End Interface
End Namespace
