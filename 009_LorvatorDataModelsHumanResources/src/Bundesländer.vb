''' <summary>
''' Is keyed by an Integer BundeslandId rather than a Guid, with Name, Kürzel and separate West and
''' Ost flags that nothing here keeps exclusive. Three collections, each an empty HashSet when the
''' object is created, list the related FST_Betriebe, FST_Firmen and FST_SondertageKategorien rows.
''' </summary>
Public Class Bundesländer

#Region "Properties"

    Public Property BundeslandId As Integer

    Public Property Name As String
    Public Property Kürzel As String

    Public Property West As Boolean
    Public Property Ost As Boolean

#End Region

#Region "Künstliche Objekte"

    Public Overridable Property FST_Betriebe As ICollection(Of FST_Betriebe) = New HashSet(Of FST_Betriebe)
    Public Overridable Property FST_Firmen As ICollection(Of FST_Firmen) = New HashSet(Of FST_Firmen)

    Public Overridable Property FST_SondertageKategorien As ICollection(Of FST_SondertageKategorien) = New HashSet(Of FST_SondertageKategorien)

#End Region

End Class
