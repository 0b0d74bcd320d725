Namespace Events

    ''' <summary>
    ''' Done is 10, which leaves 1 to 9 free for intermediate states without renumbering Done.
    ''' </summary>
    Public Enum FunctionStates
        InProgress = 0
        Done = 10
    End Enum

    ''' <summary>
    ''' Funktionen eines Bearbeiters der Veranstaltung. Ein Bearbeiter kann auch mehr als eine Funktion ausfüllen.
    ''' Die weitergegebene Enum soll möglichst nicht extern abgespeichert werden, 
    ''' da sie sich noch ändern kann und werden soll (zB Verfahrensbeschreibung).
    ''' </summary>
    Public Enum Bearbeiterfunktionen
        Manager = 0
        Assistent = 10
        Controller = 20
        Planer = 30
        Creator = Manager
        Organisator = 31
        Undefiniert = 32
    End Enum

    ''' <summary>
    ''' Wer darf die veranstaltung sehen?
    ''' </summary>
    ''' <remarks>Text muss an UserTextes angepasst werden.</remarks>
    Public Enum EventVisibilities
        ''' <summary>
        ''' Nur der Ersteller darf die Veranstlatung sehen
        ''' </summary>
        OnlyCreator = 0
        ''' <summary>
        ''' nur die in der liste Bearbeiter stehenden Personen dürfen die Veranstaltung sehen&#xD;
        ''' Der Ersteller wird automatisch als 'Manager' aufgenommen.
        ''' </summary>
        OnlyEditors = 1
        ''' <summary>
        ''' The default value 0 is OnlyCreator, so an unset visibility shows the event to its
        ''' creator only.
        ''' </summary>
        All = 2
        Alle = All
        Company = All
        [Private] = OnlyCreator
        Editors = OnlyEditors
        Manager = 3
        Sachbearbeiter = 4
    End Enum

End Namespace
