Public Class FST_MitarbeiterrollenRechte
    'key
    Public Property RechtUID As System.Guid
    'required scalar properties
    Public Property RolleUID As System.Guid
    ''' <summary>
    ''' ProgId, FunktionsId and Wert are plain integers; this class applies no range or
    ''' uniqueness check.
    ''' </summary>
    Public Property ProgId As Integer
    Public Property FunktionsId As Integer
    Public Property Wert As Integer
    'required dependent entities: Navigation Properties
    Public Overridable Property FST_Mitarbeiterrollen As HumanResources.FST_Mitarbeiterrollen
End Class
