' Holds one Lohnart record: its own UID, four optional UIDs of related records, display columns
' and integer codes. Alongside these are single navigation references and an FST_LohnartenVorgaben
' collection that starts empty.
Imports Lorvator.Enums

Public Class FST_Lohnarten


    Public Property LohnartUID As Guid
    Public Property KategorieUID As Nullable(Of Guid)
    Public Property GruppeUID As Nullable(Of Guid)
    Public Property BruttoAbrechnungsmodellUID As Nullable(Of Guid)
    Public Property NettoAbrechnungsmodellUID As Nullable(Of Guid)
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property SortId As Integer
    Public Property Farbe As Integer
    Public Property Klasse As Integer
    Public Property Steuerpflicht As Integer
    Public Property SVPflicht As Integer
    Public Property BruttoLohnschlüssel As Nullable(Of Integer)
    Public Property NettoLohnschlüssel As Nullable(Of Integer)


    ''' <summary>
    ''' Two references of the same type. Nothing in this class ties either one to
    ''' BruttoAbrechnungsmodellUID or NettoAbrechnungsmodellUID, so do not infer the pairing from
    ''' the suffix.
    ''' </summary>
    Public Overridable Property FST_Abrechnungsmodelle As FST_Abrechnungsmodelle
    Public Overridable Property FST_Abrechnungsmodelle1 As FST_Abrechnungsmodelle
    Public Overridable Property Gruppen As Gruppen
    Public Overridable Property Kategorien As Kategorien
    Public Overridable Property FST_LohnartenVorgaben As ICollection(Of FST_LohnartenVorgaben) = New HashSet(Of FST_LohnartenVorgaben)

End Class
