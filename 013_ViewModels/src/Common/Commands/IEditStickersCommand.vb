' Opens sticker editing and reports the outcome as a Boolean.
Namespace Common.Commands
    Public Interface IEditStickersCommand

        Function EditStickers() As Boolean

    End Interface
End Namespace
