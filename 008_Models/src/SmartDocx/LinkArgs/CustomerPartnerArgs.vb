' Carries a customer identifier and a partner identifier as one argument object.
Namespace SmartDocx.LinkArgs
Public Class CustomerPartnerArgs
    Public Property CustomerUID As Guid
    Public Property PartnerUID As Guid
End Class
End Namespace
