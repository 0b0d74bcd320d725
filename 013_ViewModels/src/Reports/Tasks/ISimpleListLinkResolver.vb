' Supplies a nullable link type and a nullable link Guid for simple list items.
Namespace Reports.Tasks
Public Interface ISimpleListLinkResolver

    ReadOnly Property SimpleListLinkTyp As HumanResourcesEnums.SimpleListItemLinkTypen?
    ReadOnly Property SimpleListLinkId As Guid?

End Interface
End Namespace
