' Exposes the base folder selection command; the document factory returns the same type.
Namespace Documents.Basefolders
    Public Interface ISelectBasefolderCommandComponent

        Function GetSelectBasefolderCommand() As ISelectBasefolderCommand

    End Interface
End Namespace
