Namespace WorktimesStamping
  ''' <summary>
  ''' Erstellt aus der POS-Konfiguration in der Tabelle [Mitarbeiterstamm]
  ''' eine strukturierte Vorbelegungs-Einheit
  ''' </summary>
  Public Class WorktimeAssignmentPreset
    ''' <summary>
    ''' Refernz zum Mitarbeiter
    ''' </summary>
    Public Property EmploymentUID As Guid
    ''' <summary>
    ''' Referenz zum Arbeitsort/Tätigkeitsbereich
    ''' </summary>
    Public Property WorkplaceUID As Guid
    ''' <summary>
    ''' Referenz zur Tätigkeit
    ''' </summary>
    Public Property ActivityUID As Guid
    ''' <summary>
    ''' Verweis auf die Planhinterlegung
    ''' </summary>
    Public Property PlanUID As Guid?
    ''' <summary>
    ''' Verweis auf die Event-Hinterlegung
    ''' </summary>
    Public Property EventUID As Guid?
  End Class
End Namespace
