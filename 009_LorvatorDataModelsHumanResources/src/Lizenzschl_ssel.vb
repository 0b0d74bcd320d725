''' <summary>
''' Holds one license key with its scalar values and navigation properties, and lets another
''' instance's values be copied onto it. The constructor starts the Lizenzeinträge collection empty.
''' CopyFrom overwrites every scalar value except LizenzschlüsselUID.
''' </summary>
Public Class Lizenzschlüssel

    Public Sub New()
        Me.Lizenzeinträge = New HashSet(Of Lizenzeinträge)
    End Sub

    '''<summary>
    '''Kopiert die nicht identitäts-bestimmenden Feldwerte von dem übergebenen Key in das diesem Key
    '''</summary>
    Public Sub CopyFrom(key As Lizenzschlüssel)

        ' key must not be Nothing: unlike the project's CopyFrom there is no check, so the first
        ' member access throws a NullReferenceException.
        Bezeichnung = key.Bezeichnung
        Bis = key.Bis
        ErstellerUID = key.ErstellerUID
        GruppeUID = key.GruppeUID
        ' ID is copied along with the other fields, so after the call both keys hold the same ID
        ' string.
        ID = key.ID
        KundeUID = key.KundeUID
        Notiz = key.Notiz
        StatusUID = key.StatusUID
        Storno = key.Storno
        TypUID = key.TypUID
        Von = key.Von

    End Sub

    Public Property LizenzschlüsselUID As Guid
    Public Property KundeUID As Guid
    Public Property ErstellerUID As Guid
    Public Property TypUID As Nullable(Of Guid)
    Public Property GruppeUID As Nullable(Of Guid)
    Public Property StatusUID As Nullable(Of Guid)
    Public Property ID As String
    Public Property Bezeichnung As String
    Public Property Von As Date
    Public Property Bis As Nullable(Of Date)
    Public Property Notiz As String
    Public Property Storno As Boolean

    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
    Public Overridable Property Gruppen As Gruppen
    Public Overridable Property Typen As Typen
    Public Overridable Property Kunden As Kunden
    Public Overridable Property Lizenzeinträge As ICollection(Of Lizenzeinträge)
    Public Overridable Property Statuswerte As Statuswerte

End Class
