' Supplies the sequence of Subreport values a report includes.
Namespace Reports
Public Interface ISubreportResolver

    ReadOnly Property Subreports As IEnumerable(Of HumanResourcesEnums.Subreport)

End Interface
End Namespace
