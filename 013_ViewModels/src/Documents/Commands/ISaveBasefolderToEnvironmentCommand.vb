' Stores a set of base folders into the environment in one call.
Imports Models.Documents

Namespace Documents.Commands
    Public Interface ISaveBasefolderToEnvironmentCommand
        Sub Save(folders As IEnumerable(Of BaseFolder))

    End Interface
End Namespace
