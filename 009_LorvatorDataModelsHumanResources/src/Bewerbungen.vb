''' <summary>
''' Holds one Guid-keyed record with optional Guid references, dates, paired minimum and desired pay
''' and hour figures, free-text notes, and references to related objects. It has no logic of its
''' own. Reference properties are Overridable, so a derived type can replace them, and each
''' collection starts as an empty HashSet on a new instance.
''' </summary>
Public Class Bewerbungen
    Public Property BewerbungUID As Guid
    Public Property BeschäftigungUID As Guid
    ''' <summary>
    ''' Only these three Guid references are Nullable, so each of them can hold no value at all.
    ''' </summary>
    Public Property StelleUID As Nullable(Of Guid)
    Public Property AusschreibungUID As Nullable(Of Guid)
    Public Property StatusUID As Nullable(Of Guid)
    Public Property Bezeichnung As String
    Public Property Eingang As Date
    Public Property AktuellerBeschäftigungsstatus As Integer
    Public Property MöglicherBeginn As Date
    ''' <summary>
    ''' Nothing in this class checks that a Min figure stays at or below its Wunsch figure, and an
    ''' unset Decimal reads as 0.
    ''' </summary>
    Public Property JahresgehaltMin As Decimal
    Public Property JahresgehaltWunsch As Decimal
    Public Property MonatsgehaltMin As Decimal
    Public Property MonatsgehaltWunsch As Decimal
    Public Property StundenlohnMin As Decimal
    Public Property StundenlohnWunsch As Decimal
    Public Property StundenumfangMin As Decimal
    Public Property StundenumfangWunsch As Decimal
    ''' <summary>
    ''' Only the hour maximum is Nullable, so a missing maximum can be told apart from 0.
    ''' </summary>
    Public Property StundenumfangMax As Nullable(Of Decimal)
    Public Property Sichtbarkeitslevel As Integer
    Public Property Notiz As String
    Public Property Bemerkung As String
    Public Property Kommentar As String
    Public Property EinsetzbarkeitNotiz As String
    Public Property Gehaltsnotiz As String
    Public Property Statusnotiz As String
    Public Property Herkunft As String
    Public Property Familienstand As String
    Public Property Kinder As String
    Public Overridable Property Ausschreibungen As HumanResources.Ausschreibungen
    Public Overridable Property Bewerberanforderungen As ICollection(Of HumanResources.Bewerberanforderungen) = New HashSet(Of HumanResources.Bewerberanforderungen)
    Public Overridable Property ADR_Beschäftigungen As HumanResources.ADR_Beschäftigungen
    Public Overridable Property Stellen As HumanResources.Stellen
    Public Overridable Property Bewerbereigenschaften As ICollection(Of HumanResources.Bewerbereigenschaften) = New HashSet(Of HumanResources.Bewerbereigenschaften)
    Public Overridable Property ADR_Aktendokumente As ICollection(Of HumanResources.ADR_Aktendokumente) = New HashSet(Of HumanResources.ADR_Aktendokumente)
    Public Overridable Property Statuswerte As HumanResources.Statuswerte


End Class
