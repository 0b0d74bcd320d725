' Entity with a key, label and Storno flag, owning a collection of FST_Tagesabschnitte rows that
' point back through TagesabschnittsgruppeUID.
Imports Lorvator
Imports Lorvator.Conversions
Imports HumanResourcesEnums
Imports System.Data.Entity

Public Class FST_Tagesabschnittsgruppen

    Public Sub New()
        ' Filled here so a new group can take children without a null check.
        Me.FST_Tagesabschnitte = New HashSet(Of FST_Tagesabschnitte)
    End Sub

    Public Property TagesabschnittsgruppeUID As Guid
    Public Property Bezeichnung As String
    Public Property Storno As Boolean

    Public Overridable Property FST_Tagesabschnitte As ICollection(Of FST_Tagesabschnitte)

End Class
