' Entry belonging to a Termine record through TerminUID; the nullable ParentTopUID, the
' TerminTops1 collection and the single TerminTops2 reference let entries of this type nest, and
' each entry owns a set of Terminabstimmungen.
Imports HumanResourcesEnums
Public Class TerminTops
    ''' <summary>
    ''' Starts both collections empty so callers can add to them without a null check.
    ''' </summary>
    Public Sub New()
        Me.TerminTops1 = New HashSet(Of TerminTops)
        Me.Terminabstimmungen = New HashSet(Of Terminabstimmungen)
    End Sub

    Public Property TerminTopUID As Guid
    Public Property TerminUID As Guid
    Public Property ParentTopUID As Guid?
    Public Property Titel As String
    Public Property Kürzel As String
    Public Property SortId As Integer
    Public Property Farbe As Integer
    Public Property Prio As Integer
    Public Property Status As Integer
    Public Property ErstelltAm As Date
    Public Property ErstelltVon As Guid
    Public Property Text As String
    Public Property Kommentar As String

    Public Overridable Property TerminTops1 As ICollection(Of TerminTops)

    Public Overridable Property TerminTops2 As TerminTops

    Public Overridable Property Termine As Termine

    Public Overridable Property Terminabstimmungen As ICollection(Of Terminabstimmungen)

End Class
