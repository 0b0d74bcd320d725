''' <summary>
''' Links one Funktion code to a Basisordner through BasisordnerUID and its navigation reference.
''' </summary>
Public Class BasisordnerStandardZuweisungen
    Public Property ZuweisungUID As System.Guid
    Public Property BasisordnerUID As System.Guid
    Public Property Funktion As Integer

    Public Overridable Property Basisordner As Basisordner

End Class
