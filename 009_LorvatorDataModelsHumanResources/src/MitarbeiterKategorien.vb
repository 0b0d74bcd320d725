''' <summary>
''' Tabelleneinträge für die Mitarbeiterkategorien
''' </summary>
Public Class MitarbeiterKategorien

    ''' <summary>
    ''' MitarbeiterKategorieID
    ''' </summary>
    Public Property MitarbeiterKategorieID As Integer

    ''' <summary>
    ''' Bezeichnung
    ''' </summary>
    Public Property Bezeichnung As String

    ''' <summary>
    ''' Intern
    ''' </summary>
    Public Property Intern As Boolean

    ''' <summary>
    ''' freier Mitarbeiter
    ''' </summary>
    Public Property Freelancer As Boolean

    ''' <summary>
    ''' Leiharbeiter
    ''' </summary>
    Public Property Leiharbeiter As Boolean

    ''' <summary>
    ''' Mitarbeiter Typ
    ''' </summary>
    Public Property MitarbeiterTyp As Integer

End Class
