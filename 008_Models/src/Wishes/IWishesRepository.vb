Namespace Wishes
''' <summary>
''' Declares no Add and no SaveChanges. IWishesUnitOfWork declares SaveChanges.
''' </summary>
Public Interface IWishesRepository

    Sub Delete(ByVal wish As Wish)

    ''' <summary>
    ''' Takes the Wish instance itself rather than an id, so callers need the object in hand.
    ''' </summary>
    Sub MarkAsChanged(ByVal wish As Wish)

    Sub ClearChanges()

    Function GetEmploymentWishes(ByVal employmentIds As IEnumerable(Of Guid), ByVal intervalStart As DateTime, ByVal intervalEnd As DateTime) As IList(Of Wish)

    ''' <summary>
    ''' Businesses come before departments; both are Guid sequences, so swapping them still
    ''' compiles.
    ''' </summary>
    Function GetWishes(ByVal businesses As IEnumerable(Of Guid), ByVal departments As IEnumerable(Of Guid), ByVal intervalStart As DateTime, ByVal intervalEnd As DateTime) As IList(Of Wish)

End Interface
End Namespace
