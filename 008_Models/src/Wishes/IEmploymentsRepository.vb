' Employments of the given businesses and departments on a day, optionally including those with
' wishes.
Namespace Wishes
Public Interface IEmploymentsRepository

    Function GetEmployments(ByVal businesses As IEnumerable(Of Guid), ByVal departments As IEnumerable(Of Guid), ByVal day As DateTime, ByVal includeEmploymentsWithWishes As Boolean) As IList(Of Employment)

End Interface
End Namespace
