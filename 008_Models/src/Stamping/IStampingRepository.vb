' Contract for time stamping. It reads an employment, and the stamp data for one day given
' businesses, departments, deltaPlan and default workplace and activity ids. It then performs the
' action described by a StampingInformation.
Imports Models.Stampingmodel
Imports Models.Employees

Namespace Stamping


    Public Interface IStampingRepository

        Function GetEmploymentInfo(ByVal employmentUID As Guid) As Employment
        Function GetStampingInformation(ByVal employmentUID As Guid, ByVal day As Date, ByVal deltaPlan As Integer, ByVal businesses As IEnumerable(Of Guid), departments As IEnumerable(Of Guid), defaultWorkplaceUID As Guid, defaultActivityUID As Guid) As StampData
        Sub PerformStampingAction(ByVal information As StampingInformation)

    End Interface

End Namespace
