''' <summary>
''' Holds one entry of a Buchungsvorlagen record's BuchungsvorlagenElemente collection. VorlageUID
''' and KontoUID sit beside the Buchungsvorlagen and Konten references, SortId sets its position,
''' and Abgang and Zugang are separate Single amounts.
''' </summary>
Public Class BuchungsvorlagenElemente

#Region "Properties"

    Public Property ElementUID As Guid

#End Region

#Region "Informationen"

    Public Property VorlageUID As Guid

    Public Property KontoUID As Guid

    Public Property SortId As Integer

    Public Property Abgang As Single
    Public Property Zugang As Single

    Public Property Buchungstyp As Integer
    Public Property Sichtbarkeitslevel As Integer

    Public Property Buchungstext As String

#End Region

#Region "Abhängigkeiten"

    Public Overridable Property Buchungsvorlagen As Buchungsvorlagen

    Public Overridable Property Konten As Konten

#End Region

End Class
