''' <summary>
''' Describes a folder tied to a SystemUID, with optional KundenbetriebUID, KategorieUID and
''' GruppeUID links, an optional GültigAb/GültigBis range and navigation properties to the related
''' records. CopyFrom overwrites this folder's data fields with another folder's values while its
''' OrdnerUID stays unchanged.
''' </summary>
Public Class SystemOrdner

#Region " Eigenschaften "
    Property OrdnerUID As Guid

    Property SystemUID As Guid

    Property ErfasserUID As Guid

    Property KundenbetriebUID As Guid?

    Property KategorieUID As Guid?

    Property GruppeUID As Guid?

    Property Bezeichnung As String

    Property SortId As Integer

    Property OberordnerTyp As String

    Property Oberordner As String

    Property Ordner As String

    Property Freigabe As String

    Property Status As Integer

    Property GültigAb As Date?

    Property GültigBis As Date?

    Property Notiz As String

#End Region
#Region " Methoden "
    ''' <summary>
    ''' Every data field except the OrdnerUID key is taken from folder; navigation properties are
    ''' not copied.
    ''' </summary>
    Public Sub CopyFrom(folder As SystemOrdner)
        ' A Nothing source is ignored, leaving this folder unchanged.
        If folder Is Nothing Then
            Return
        End If
        Bezeichnung = folder.Bezeichnung
        ErfasserUID = folder.ErfasserUID
        Freigabe = folder.Freigabe
        GruppeUID = folder.GruppeUID
        GültigAb = folder.GültigAb
        GültigBis = folder.GültigBis
        KategorieUID = folder.KategorieUID
        KundenbetriebUID = folder.KundenbetriebUID
        Notiz = folder.Notiz
        Oberordner = folder.Oberordner
        OberordnerTyp = folder.OberordnerTyp
        Ordner = folder.Ordner
        SortId = folder.SortId
        Status = folder.Status
        SystemUID = folder.SystemUID
    End Sub
#End Region
#Region " Navigationen "
    Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen

    Overridable Property Gruppen As Gruppen

    Overridable Property Kategorien As Kategorien

    Overridable Property Kundenbetriebe As Kundenbetriebe

    Overridable Property SystemInfos As SystemInfo

#End Region
End Class
