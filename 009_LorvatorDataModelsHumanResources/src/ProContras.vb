' Holds one record of this entity as plain properties: a Guid key, references to an employment,
' category, group, status and type, three text fields, and integer scores and flags. Navigation
' properties expose the referenced records as objects.
Imports HumanResources.Enums
Imports Lorvator.DataModels.Organisation
Imports Lorvator.DataModels.FieldServices

Partial Public Class ProContras

#Region " Properties "

    Public Property ProContraUID As Guid
    ''' <summary>
    ''' Guid? keys may be Nothing and mark optional references, while ErstellerUID and LinkUID are
    ''' plain Guid and always hold a value.
    ''' </summary>
    Public Property BeschäftigungUID As Guid?
    Public Property ErstellerUID As Guid
    Public Property BearbeiterUID As Guid?
    Public Property KategorieUID As Guid?
    Public Property GruppeUID As Guid?
    Public Property Titel As String
    Public Property Wert As Integer
    Public Property Faktor As Integer
    Public Property Sichtbarkeitslevel As Integer
    Public Property Notiz As String
    Public Property Bemerkung As String
    Public Property Kommentar As String
    Public Property StatusUID As Guid?
    Public Property Privat As Integer
    Public Property LinkTyp As Integer
    ''' <summary>
    ''' No navigation here corresponds to LinkUID, so the linked record cannot be loaded through
    ''' this object.
    ''' </summary>
    Public Property LinkUID As Guid
    Public Property TypUID As Guid?

#End Region 'Properties

#Region " Navigations "

    ''' <summary>
    ''' Navigations are Overridable so a derived class can override their getters.
    ''' </summary>
    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen

    Public Overridable Property ADR_Beschäftigungen1 As ADR_Beschäftigungen

    Public Overridable Property ADR_Beschäftigungen2 As ADR_Beschäftigungen

    Public Overridable Property Gruppen As Gruppen

    Public Overridable Property Kategorien As Kategorien

    Public Overridable Property Typen As Typen

    Public Overridable Property Statuswerte As Statuswerte

#End Region 'Navigations

End Class
