''' <summary>
''' Plain data record keyed by Guid values: a date with its close level, visibility level and close
''' time, plus the Geldkonten and FST_Benutzer objects it refers to.
''' </summary>
Public Class AbgeschlosseneTage
    Public Property TagUID As System.Guid
    Public Property GeldkontoUID As System.Guid
    Public Property ClosedUserUID As System.Guid
    Public Property Datum As Date
    Public Property CloseLevel As Integer
    Public Property Sichtbarkeitslevel As Integer
    Public Property ClosedTime As Date
    Public Property ProgID As Integer
    Public Property Funktion As Integer

    Public Overridable Property FST_Benutzer As FST_Benutzer
    Public Overridable Property Geldkonten As Geldkonten

End Class
