''' <summary>
''' Holds one record keyed by BuchungsvorlageUID, with text, sort, colour, visibility and Storno
''' fields and a GeldkontoUID stored beside the Overridable Geldkonten reference. Its
''' BuchungsvorlagenElemente collection starts as an empty HashSet, so it is not Nothing until
''' reassigned.
''' </summary>
Public Class Buchungsvorlagen

#Region "Properties"

    Public Property BuchungsvorlageUID As Guid

    Public Property Bezeichnung As String
    Public Property Kürzel As String

    Public Property SortId As Integer

    Public Property Farbe As Integer
    Public Property Sichtbarkeitslevel As Integer

    Public Property Notiz As String

    Public Property Storno As Boolean

#End Region

#Region "Informationen"

    Public Property GeldkontoUID As Guid

#End Region

#Region "Abhängigkeiten"

    Public Overridable Property Geldkonten As Geldkonten

#End Region

#Region "Künstliche Objekte"

    Public Overridable Property BuchungsvorlagenElemente As ICollection(Of BuchungsvorlagenElemente) = New HashSet(Of BuchungsvorlagenElemente)


#End Region

End Class
