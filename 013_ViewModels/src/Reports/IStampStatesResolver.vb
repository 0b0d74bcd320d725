' Supplies the ZeitenStatusEinsatz values a report includes.
Namespace Reports
Public Interface IStampStatesResolver

    ReadOnly Property StampStates As IEnumerable(Of HumanResourcesEnums.ZeitenStatusEinsatz)

End Interface
End Namespace
