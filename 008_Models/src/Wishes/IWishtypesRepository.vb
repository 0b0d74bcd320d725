' Wish types available to the given businesses.
Namespace Wishes
Public Interface IWishtypesRepository

    Function GetWishtypes(ByVal businesses As IEnumerable(Of Guid)) As IList(Of WishType)

End Interface
End Namespace
