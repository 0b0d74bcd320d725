''' <summary>
''' Record with an integer-coded Wunschart and a Storno flag, linked to wishes, Betriebe and
''' availabilities through three collections.
''' </summary>
Public Class FST_Wunschbuchtypen
    ''' <summary>
    ''' Each collection starts as an empty set, so callers can add items straight after construction
    ''' without a Nothing check.
    ''' </summary>
    Public Sub New()
        Me.ADR_Wünsche = New HashSet(Of ADR_Wünsche)()
        Me.FST_Betriebe = New HashSet(Of FST_Betriebe)()
        Me.ADR_Verfügbarkeiten = New HashSet(Of ADR_Verfügbarkeiten)()
    End Sub

    Public Property WunschbuchtypUID As Guid
    Public Property WunschbuchtypId As Int32
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property Farbe As Int32
    Public Property SortId As Int32
    Public Property Wunschart As Int32
    Public Property Storno As Boolean

    Public Overridable Property ADR_Wünsche As ICollection(Of ADR_Wünsche)
    Public Overridable Property FST_Betriebe As ICollection(Of FST_Betriebe)
    Public Overridable Property ADR_Verfügbarkeiten As ICollection(Of ADR_Verfügbarkeiten)
End Class
