Imports HumanResourcesEnums
Imports Models.Documents
Imports ViewModels.Services

Namespace Documents
    ''' <summary>
    ''' The documents attached to a meeting, an event or another link, as far as the user's
    ''' visibility level shows them; without a link id there are none.
    ''' </summary>
    Public Class DocumentsViewModel
        Inherits LinkedItemsViewModel(Of Document)

        Private ReadOnly _dataComponents As IAttachmentsDataComponent

        Public Sub New(dataComponents As IAttachmentsDataComponent, Optional services As IServicesFactory = Nothing, Optional commands As CommandComponentSystem = Nothing)
            _dataComponents = dataComponents
            SetServices(services)
        End Sub

        Public Function LoadDocumentsAsync(linkTyp As AnhangLinkTypen, linkId As Guid?) As Task
            Dim level = If(ServicesFactory?.GetEnvironmentProvider()?.GetVisibilityLevel(), CType(Nothing, Sichtbarkeitslevel?)).GetValueOrDefault()
            Return LoadItemsAsync(Function() If(linkId.HasValue, _dataComponents.Attachments.GetAttachments(linkTyp, linkId.Value, level).OrderBy(Function(d) d.Name), New Document() {}),
                                  Function(s) s.ErrorLoadingDocuments)
        End Function

    End Class
End Namespace
