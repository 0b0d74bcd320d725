' Read-only access to stamping models: all of them, one by id, or one employment's.
Namespace Stampingmodel

    Public Interface IStampingModelsRepository

        Function GetAll() As IList(Of Stampingmodel)
        Function GetStampingModel(ByVal id As Guid) As Stampingmodel
        Function GetEmploymentStampingmodel(ByVal employmentId As Guid) As Stampingmodel

    End Interface

End Namespace
