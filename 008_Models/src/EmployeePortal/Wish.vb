' Holds an employment's wish for one day, along with the color, kind and short name of its type.
' Equality and hashing use only the day and EmploymentUID.
Imports HumanResourcesEnums
Namespace EmployeePortal
Public Class Wish
    Property EmploymentUID As Guid
    Property Day As Date
    Property Note As String
    Property TypeUID As Guid
    Property TypeColor As Integer
    Property TypeKind As WunschartEnum
    Property TypeShortname As String

    Public Overrides Function Equals(obj As Object) As Boolean
        Dim result As Boolean
        If obj Is Nothing Then
            result = False
        ElseIf obj.[GetType]() IsNot GetType(Wish) Then
            result = False
        Else
            Dim other As Wish = DirectCast(obj, Wish)
            ' Note and the type fields are ignored, so different wishes on the same day compare
            ' equal. Date.Compare also compares the time of day.
            result = Date.Compare(Day, other.Day) = 0 AndAlso EmploymentUID = other.EmploymentUID
        End If
        Return result
    End Function

    Public Overrides Function GetHashCode() As Integer
        ' XORs both hashes, which keeps hashing consistent with the same two fields used in
        ' Equals.
        Return Day.GetHashCode() Xor EmploymentUID.GetHashCode()
    End Function
End Class
End Namespace
