' Holds an employee sort group with a GUID key, title, short name, sort position and Integer
' colour. Unlike the cost center and employee group models, it has no numeric Id.
Namespace EmployeesAdministration.Company
    Public Class EmployeeSortGroup
        Public Property EmployeeSortGroupUID As Guid
        Public Property Title As String
        Public Property ShortName As String
        Public Property SortId As Integer
        Public Property Color As Integer
        ''' <summary>
        ''' Kontrolle ob der Eintrag gelöscht ist
        ''' </summary>
        Public Property Storno As Boolean
    End Class
End Namespace
