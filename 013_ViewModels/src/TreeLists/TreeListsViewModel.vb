Imports HumanResourcesEnums
Imports Models.TreeLists
Imports ViewModels.Services

Namespace TreeLists
    ''' <summary>
    ''' The tree lists linked to a meeting, an event or another link; without a link id there are
    ''' none.
    ''' </summary>
    Public Class TreeListsViewModel
        Inherits LinkedItemsViewModel(Of TreeList)

        Private ReadOnly _dataComponents As ITreeListDataComponent

        Public Sub New(dataComponents As ITreeListDataComponent, Optional services As IServicesFactory = Nothing, Optional commands As CommandComponentSystem = Nothing)
            _dataComponents = dataComponents
            SetServices(services)
        End Sub

        Public Function LoadListsAsync(linkTyp As TreeListLinkTyp, linkId As Guid?) As Task
            Return LoadItemsAsync(Function() If(linkId.HasValue, _dataComponents.TreeLists.GetLists(linkTyp, linkId.Value), New TreeList() {}),
                                  Function(s) s.ErrorLoadingData)
        End Function

    End Class
End Namespace
