Imports Models.Employments

Namespace TreeLists
Public Interface ITreeListUnitOfWork
    Inherits IRepository
    ReadOnly Property Lists As ITreeListRepository

    ReadOnly Property Items As ITreeListItemRepository

    ''' <summary>
    ''' Feeds employments repository. ISolrotroUnitOfWork redeclares a property with this name and
    ''' type.
    ''' </summary>
    ReadOnly Property Employments As Models.Feeds.IEmploymentsRepository

    ReadOnly Property Types As Models.Common.ITypesRepository

End Interface
End Namespace
