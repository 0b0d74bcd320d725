' Visibility rows belong to a SichtbarkeitLinkTypen link type and a link id; AddRange adds many
' rows in one call.
Imports Models.Common
Imports HumanResourcesEnums

Namespace Common
    Public Interface IVisibilitiesRepository
        Sub Add(visibility As Visibility)
        Sub AddRange(visibilities As IEnumerable(Of Visibility))
        Sub Delete(visibility As Visibility)
        Sub MarkAsChanged(visibility As Visibility)
        Sub ClearChanges()


        Function GetVisibilities(linkType As SichtbarkeitLinkTypen, linkUID As Guid) As IList(Of Visibility)
    End Interface

End Namespace
