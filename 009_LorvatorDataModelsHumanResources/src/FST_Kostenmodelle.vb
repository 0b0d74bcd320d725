' Data-only record with five Guid keys, two text values and two collections that start as empty
' HashSets: ADR_Einsetzbarkeiten and FST_Kostenmodelldetails, whose items each carry a reference
' back to a single FST_Kostenmodelle.
Imports System
Imports System.Collections.Generic

Public Class FST_Kostenmodelle
    Public Property KostenmodellUID As System.Guid
    Public Property OrganisationUID As System.Guid
    Public Property FirmaUID As System.Guid
    Public Property BetriebUID As System.Guid
    Public Property AbteilungUID As System.Guid
    Public Property Bezeichnung As String
    Public Property Kürzel As String

    Public Overridable Property ADR_Einsetzbarkeiten As ICollection(Of ADR_Einsetzbarkeiten) = New HashSet(Of ADR_Einsetzbarkeiten)
    Public Overridable Property FST_Kostenmodelldetails As ICollection(Of FST_Kostenmodelldetails) = New HashSet(Of FST_Kostenmodelldetails)

End Class
