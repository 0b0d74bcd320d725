''' <summary>
''' Pairs LandUID with SpracheUID, but only the Sprachen side has a navigation property.
''' </summary>
Public Class Landessprachen
    Public Property LandesspracheUID As Guid
    Public Property LandUID As Guid
    Public Property SpracheUID As Guid


    Public Overridable Property Sprachen As Sprachen

End Class
