' Repository for event functions. It looks up all functions of one event by event id. It declares
' ClearChanges but no SaveChanges of its own.
Namespace Events
    ''' <summary>
    ''' Repository für das Funktionsmodel abfragen 
    ''' </summary>
    Public Interface IFunctionsRepository

        Sub Add(ByVal [function] As EventFunction)
        Sub Delete(ByVal [function] As EventFunction)
        Sub MarkAsChanged(ByVal [function] As EventFunction)
        Sub ClearChanges()

        Function GetEventFunctions(eventId As Guid) As IList(Of EventFunction)

    End Interface
End Namespace
