''' <summary>
''' Holds one family member of an employee, with names, contact details, optional type and status
''' keys, and a collection of assigned property values.
''' </summary>
Public Class ADR_Familienmitglieder

    Public Sub New()
        ' Starts the property collection as an empty set so callers can add assignments without a
        ' null check; the setter still allows replacing it.
        Me.ADR_FamilienmitgliedProperties = New HashSet(Of ADR_FamilienmitgliedProperties)
    End Sub

    Public Property FamilienmitgliedUID As Guid

    Public Property MitarbeiterUID As Guid

    Public Property Name As String

    Public Property Vorname As String

    Public Property GeburtsDatum As Nullable(Of Date)

    Public Property Beruf As String

    Public Property Notiz As String

    Public Property TypUID As Nullable(Of Guid)

    Public Property StatusUID As Nullable(Of Guid)

    Public Property Rufname As String

    Public Property Telefon1 As String

    Public Property Telefon2 As String

    Public Property Email As String

    Public Property Benachrichtigungslevel As Integer

    Public Overridable Property Typen As Typen

    Public Overridable Property ADR_FamilienmitgliedProperties As ICollection(Of ADR_FamilienmitgliedProperties)

    Public Overridable Property ADR As ADR

    Public Overridable Property Statuswerte As Statuswerte

End Class
