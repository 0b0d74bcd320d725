' Protocols attach to records by a ProtokollLinkTypen link type and a link id. Reads widen step by
' step: one protocol by id, one record's protocols, several records of one type, then several
' records across link types. The last two can be narrowed to one writer by a nullable writerId.
Imports Models.Common
Imports HumanResourcesEnums

Namespace Common
    Public Interface IProtocolsDataComponent

        ReadOnly Property Protocols As IProtocolsRepository

    End Interface

    Public Interface IProtocolsRepository

        Sub Add(protocol As Protocol)
        Sub Delete(protocol As Protocol)
        Sub MarkAsChanged(protocol As Protocol)
        Sub ClearChanges()
        Sub SaveChanges()

        Function GetProtocol(id As Guid) As Protocol
        Function GetProtocols(linkType As ProtokollLinkTypen, linkUID As Guid) As IEnumerable(Of Protocol)
        Function GetProtocols(linkType As ProtokollLinkTypen, linkUIDs As IEnumerable(Of Guid), Optional writerId As Guid? = Nothing) As IEnumerable(Of Protocol)
        Function GetProtocols(linkTypes As IEnumerable(Of ProtokollLinkTypen), linkUIDs As IEnumerable(Of Guid), Optional writerId As Guid? = Nothing) As IEnumerable(Of Protocol)

    End Interface

End Namespace
