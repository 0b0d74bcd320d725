' Pairs a Business with a Department as one assignment target.
Namespace Assignment
Public Class Assignment
    Property Business As Business
    Property Department As Department
End Class
End Namespace
