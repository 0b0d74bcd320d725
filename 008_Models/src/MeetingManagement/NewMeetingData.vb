' Public fields gathering what a new meeting needs, where nullable UIDs mark optional links to
' customer, address, project and task.
Imports HumanResourcesEnums

Namespace MeetingManagement
Public Class NewMeetingData

    Public CustomerUID As Guid?
    Public CustomerAdressUID As Guid?
    Public CustomerProjectUID As Guid?
    Public DepartmentUID As Guid
    ''' <summary>
    ''' Field initializers run in declaration order at construction, so EndTime reads Date.Now
    ''' before StartTime does, and the gap between them can be slightly under one hour.
    ''' </summary>
    Public EndTime As Date = Date.Now.AddHours(1)
    Public FactoryUID As Guid
    Public MeetingUID As Guid
    Public StartTime As Date = Date.Now
    Public TaskUID As Guid?
    Public Type As TerminArten = TerminArten.Termin

End Class
End Namespace
