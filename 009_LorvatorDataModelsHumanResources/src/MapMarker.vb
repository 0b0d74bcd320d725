''' <summary>
''' marker auf dem globus, fehler etc.
''' </summary>
Public Class MapMarker

    ''' <summary>
    ''' uid
    ''' </summary>
    Public Property MarkerUID As System.Guid

    ''' <summary>
    ''' location uid
    ''' </summary>
    Public Property LocationUID As System.Guid


    ''' <summary>
    ''' event uid
    ''' </summary>
    Public Property EventUID As System.Nullable(Of System.Guid)

    ''' <summary>
    ''' typ uid
    ''' </summary>
    Public Property TypUID As System.Nullable(Of System.Guid)

    ''' <summary>
    ''' bezeichnung
    ''' </summary>
    Public Property Bezeichnung As String

    ''' <summary>
    ''' notiz
    ''' </summary>
    Public Property Notiz As String


    ''' <summary>
    ''' latitude
    ''' </summary>
    Public Property Latitude As System.Nullable(Of Double)


    ''' <summary>
    ''' longitude
    ''' </summary>
    Public Property Longitude As System.Nullable(Of Double)


    ''' <summary>
    ''' Beziehung zu Event
    ''' </summary>
    Public Overridable Property Events As Events

    ''' <summary>
    ''' Beziehung zu Location
    ''' </summary>
    Public Overridable Property Locations As Locations


    ''' <summary>
    ''' Beziehung zu Typ
    ''' </summary>
    Public Overridable Property Typen As Typen

End Class
