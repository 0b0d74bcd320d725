' Treats two TaskData values as equal when their TaskUID matches, and hashes that same key so
' hashing collections and Distinct agree with Equals.
Imports Models.TaskManagement

Namespace TaskManagement
    Public Class TaskDataEqualityComparer
        Implements IEqualityComparer(Of TaskData)

        Public Overloads Function Equals(x As TaskData, y As TaskData) As Boolean Implements IEqualityComparer(Of TaskData).Equals
            Return x.TaskUID = y.TaskUID
        End Function

        Public Overloads Function GetHashCode(obj As TaskData) As Integer Implements IEqualityComparer(Of TaskData).GetHashCode
            Return obj.TaskUID.GetHashCode()
        End Function
    End Class
End Namespace
