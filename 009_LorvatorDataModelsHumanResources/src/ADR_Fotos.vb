''' <summary>
''' Pairs two byte arrays with a MitarbeiterUID and an Overridable ADR reference.
''' </summary>
Public Class ADR_Fotos

    Public Property MitarbeiterUID As System.Guid

    Public Property FotoGroß As Byte()

    Public Property FotoKlein As Byte()

    Public Overridable Property ADR As ADR

End Class
