''' <summary>
''' Describes an entry by number, label, default string and type code. It owns two collections,
''' standard assignments and Anhänge, and each starts as an empty HashSet.
''' </summary>
Public Class Basisordner
    Public Property BasisordnerUID As System.Guid
    Public Property Nummer As Integer
    Public Property Bezeichnung As String
    Public Property Standardwert As String
    Public Property Typ As Integer

    Public Overridable Property BasisordnerStandardZuweisungen As ICollection(Of BasisordnerStandardZuweisungen) = New HashSet(Of BasisordnerStandardZuweisungen)
    Public Overridable Property Anhänge As ICollection(Of Anhänge) = New HashSet(Of Anhänge)

End Class
