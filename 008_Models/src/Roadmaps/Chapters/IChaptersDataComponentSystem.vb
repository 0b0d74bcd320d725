Imports Models.Common

Namespace Roadmaps.Chapters
    ''' <summary>
    ''' The data components that edit and list chapters, with the states and types they offer.
    ''' </summary>
    Public Interface IChaptersDataComponentSystem
        Inherits IDataComponentSystem, IChaptersDataComponent, IStatesDataComponent, ITypesDataComponent
    End Interface
End Namespace
