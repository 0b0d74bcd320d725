''' <summary>
''' Records Brutto, Netto and MwStBetrag as independent Single values, and this class computes none
''' of them from the others. EventUID, ProjektUID, BetriebUID, AbteilungUID and TypUID are nullable
''' Guid values, so each of the Events, Kundenprojekte, FST_Betriebe, FST_Abteilungen and Typen
''' references can be absent.
''' </summary>
Public Class Budgets

#Region "Properties"

    Public Property BudgetUID As Guid

#End Region

#Region "Informationen"

    Public Property EventUID As Guid?
    Public Property ProjektUID As Guid?

    Public Property BetriebUID As Guid?
    Public Property AbteilungUID As Guid?

    Public Property TypUID As Guid?

    Public Property Brutto As Single
    Public Property Netto As Single
    Public Property MwStBetrag As Single

    Public Property Notiz As String

#End Region

#Region "Abhängigkeiten"

    Public Overridable Property Events As Events

    Public Overridable Property FST_Abteilungen As FST_Abteilungen

    Public Overridable Property FST_Betriebe As FST_Betriebe

    Public Overridable Property Kundenprojekte As Kundenprojekte

    Public Overridable Property Typen As Typen

#End Region

End Class
