' Record whose Tischdiagramm holds raw bytes, optionally tied to a Räume through the nullable
' RaumUID and referenced by a set of RaumreservierungsTischpläne that the constructor creates
' empty.
Imports HumanResourcesEnums
Public Class Tischpläne
    Public Sub New()
        Me.RaumreservierungsTischpläne = New HashSet(Of RaumreservierungsTischpläne)
    End Sub

    Public Property TischplanUID As Guid
    Public Property ErstellerUID As Guid
    ''' <summary>
    ''' Nullable, so a record may exist with no Räume attached.
    ''' </summary>
    Public Property RaumUID As Guid?
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property Farbe As Integer
    Public Property SortId As Integer
    Public Property Typ As Integer
    Public Property ErstelltAm As Date
    Public Property Tischdiagramm As Byte()
    Public Property AnzahlPersonen As Integer
    Public Property Notiz As String
    Public Property Hinweis As String

    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen

    Public Overridable Property Räume As Räume

    Public Overridable Property RaumreservierungsTischpläne As ICollection(Of RaumreservierungsTischpläne)

End Class
