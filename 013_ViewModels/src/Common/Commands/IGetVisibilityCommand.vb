' Creates new Visibility entries for a linked object id; the second overload also takes the
' SichtbarkeitLinkTypen kind of the link.
Imports System.Collections.Generic
Imports Models.Common

Namespace Common.Commands
    Public Interface IGetVisibilityCommand

        Function GetNewVisibilities(linkUID As Guid) As IEnumerable(Of Visibility)
        Function GetNewVisibilities(linkUID As Guid, linkType As HumanResourcesEnums.SichtbarkeitLinkTypen) As IEnumerable(Of Visibility)

    End Interface
End Namespace
