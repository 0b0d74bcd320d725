' Declares wish creation from presets, returning changed and new availabilities separately.
Imports Models.Wishes

Namespace Wishes.Commands
    Public Interface ICreateWishCommand
        Function CreateWishes(presets As CreateWishPresets) As CreateWishesResult
    End Interface

    ''' <summary>
    ''' Because this is a structure, a default instance leaves both sequences Nothing.
    ''' </summary>
    Public Structure CreateWishesResult
        Public ChangedWishes As IEnumerable(Of Availability)
        Public NewWishes As IEnumerable(Of Availability)
    End Structure

End Namespace
