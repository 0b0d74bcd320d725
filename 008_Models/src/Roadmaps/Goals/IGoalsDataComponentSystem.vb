Namespace Roadmaps.Goals
    ''' <summary>
    ''' The data components that list goals.
    ''' </summary>
    Public Interface IGoalsDataComponentSystem
        Inherits IDataComponentSystem, IGoalsDataComponent
    End Interface
End Namespace
