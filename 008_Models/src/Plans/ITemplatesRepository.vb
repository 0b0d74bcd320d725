' Reads all templates or only those of one business.
Namespace Plans
    Public Interface ITemplatesRepository
        Function GetTemplates() As IList(Of Templates.Template)
        Function GetTemplates(businessId As Guid) As IList(Of Templates.Template)
    End Interface
End Namespace
