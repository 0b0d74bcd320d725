' Repository for the info board. It returns InfoItem entries filtered by business ids, department
' ids and one day.
Namespace Infoboard

    ''' <summary>
    ''' Repository für den Infoboard.
    ''' </summary>
    Public Interface IInfoItemsRepository

        Function GetInfoItems(ByVal businesses As IEnumerable(Of Guid), ByVal departments As IEnumerable(Of Guid), ByVal day As DateTime) As IEnumerable(Of InfoItem)

    End Interface
End Namespace
