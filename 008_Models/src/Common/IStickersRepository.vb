' Stickers are read only in bulk, either all of them or the set GetValidStickers returns.
Imports System.Collections.Generic

Namespace Common
    Public Interface IStickersRepository
        Sub Add(sticker As Sticker)
        Sub Delete(sticker As Sticker)
        Sub MarkAsChanged(sticker As Sticker)

        Function GetAll() As IEnumerable(Of Sticker)
        Function GetValidStickers() As IEnumerable(Of Sticker)

        Sub ClearChanges()
        Sub SaveChanges()
    End Interface
End Namespace
