' Returns one chosen BaseFolder and takes no input.
Imports Models.Documents

Namespace Documents.Basefolders
    Public Interface ISelectBasefolderCommand

        Function SelectBasefolder() As BaseFolder

    End Interface
End Namespace
