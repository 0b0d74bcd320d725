namespace Events.Availabilities

    ''' <summary>
    ''' Quelle der Anwesenheit
    ''' </summary>
    Public Enum AvailabilitySources
        ''' <summary>
        ''' Aus Anwesenheit-Überschreibung
        ''' </summary>
        Availability
        ''' <summary>
        ''' Aus Anwesenheitswunsch
        ''' </summary>
        Wish
        ''' <summary>
        ''' Aus Anstellung ohne Anwesenheitswunsch
        ''' </summary>
        EmploymentWithoutWish
    End Enum

End Namespace
