''' <summary>
''' Holds one view record: its identity, display data (name, short code, colour, sort order), type,
''' option string and links to a business, department and employment by Guid. Copy takes every one
''' of these values from a template except AnsichtUID, so the target keeps its own identity. Passing
''' Nothing as the template throws on the first member read.
''' </summary>
Public Class Ansichten
    Public Property AnsichtUID As Guid
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property Farbe As Integer
    Public Property SortId As Integer
    Public Property Typ As Integer
    Public Property AnsichtsOptionen As String
    Public Property Serialisierung As Integer
    Public Property BetriebUID As Guid
    Public Property AbteilungUID As Guid
    Public Property BeschäftigungUID As Guid


    ''' <summary>
    ''' Kopiert die übergebenen Parameter in die wichtigsten Eigenschaften
    ''' dieses Entities.
    ''' </summary>
    Public Sub Copy(template As Ansichten)
        With template
            Me.AbteilungUID = .AbteilungUID
            Me.AnsichtsOptionen = .AnsichtsOptionen
            Me.BeschäftigungUID = .BeschäftigungUID
            Me.BetriebUID = .BetriebUID
            Me.Bezeichnung = .Bezeichnung
            Me.Farbe = .Farbe
            Me.Kürzel = .Kürzel
            Me.Serialisierung = .Serialisierung
            Me.SortId = .SortId
            Me.Typ = .Typ
        End With
    End Sub

End Class
