' Holds a route value for one employment and business, valid between optional start and end dates.
Namespace Settlements
Public Class Workway
    Public Property WorkWayUID As Guid
    Public Property EmploymentUID As Guid
    Public Property BusinessUID As Guid
    Public Property Route As Single
    Public Property ValidStart As Date?
    Public Property ValidEnd As Date?


End Class
End Namespace
