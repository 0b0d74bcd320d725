' Holds one sprint record as plain properties: key GUIDs and scalar values, plus navigation
' properties for the related objects and child collections, so each relation appears both as a
' GUID and as an object reference.
Partial Public Class Sprints


    Public Property SprintUID As System.Guid

    Public Property Bezeichnung As String

    Public Property Kürzel As String

    Public Property SortId As Integer

    ''' <summary>
    ''' Start and Ende are nullable, so a sprint can exist without dates; StartGeplant and
    ''' EndeGeplant are a second, separate nullable pair.
    ''' </summary>
    Public Property Start As Nullable(Of Date)

    Public Property Ende As Nullable(Of Date)

    Public Property BetriebUID As System.Guid

    Public Property AbteilungUID As System.Guid

    Public Property Prio As Integer

    Public Property Farbe As Integer

    Public Property StartGeplant As Nullable(Of Date)

    Public Property EndeGeplant As Nullable(Of Date)

    Public Property SymbolUID As Nullable(Of System.Guid)

    Public Property Status As Integer

    Public Property KategorieUID As Nullable(Of System.Guid)

    Public Property GruppeUID As Nullable(Of System.Guid)


    Public Overridable Property FST_Abteilungen As FST_Abteilungen

    Public Overridable Property FST_Betriebe As FST_Betriebe

    Public Overridable Property Symbole As Symbole

    ''' <summary>
    ''' Each collection starts as an empty HashSet, so children can be added to a new sprint without
    ''' a null check, and an item equal to one already present is not added again.
    ''' </summary>
    Public Overridable Property Sprintteilnehmer As ICollection(Of Sprintteilnehmer) = New HashSet(Of Sprintteilnehmer)

    Public Overridable Property Tasks As ICollection(Of Tasks) = New HashSet(Of Tasks)

    Public Overridable Property Gruppen As Gruppen

    Public Overridable Property Kategorien As Kategorien

    Public Overridable Property Termine As ICollection(Of Termine) = New HashSet(Of Termine)

End Class
