''' <summary>
''' Period record with optional start and end dates, optional links to one group and one category,
''' and display settings such as colours and calendar visibility. Five related collections belong to
''' each period. They and the two single links are Overridable, so a subclass can replace how they
''' are supplied.
''' </summary>
Public Class Zeiträume
    ''' <summary>
    ''' Gives every collection an empty HashSet so a new period can take related items without null
    ''' checks.
    ''' </summary>
    Public Sub New()
        Standardbedarfe = New HashSet(Of Standardbedarfe)
        ADR_SollzeitenAusnahmen = New HashSet(Of ADR_SollzeitenAusnahmen)
        Tageskompetenzvorlagen = New HashSet(Of Tageskompetenzvorlagen)
        Sollbedarfe = New HashSet(Of Sollbedarfe)
        Urlaubssperren = New HashSet(Of Urlaubssperren)
    End Sub

    Public Property ZeitraumUID As Guid
    Public Property KategorieUID As Guid?
    Public Property GruppeUID As Guid?
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property SortId As Integer
    Public Property Farbe As Integer
    ''' <summary>
    ''' Start and Ende are nullable, so either end of a period may be left open.
    ''' </summary>
    Public Property Start As Date?
    Public Property Ende As Date?
    Public Property InKalenderAnzeigen As Boolean
    Public Property Kalenderfarbe As Integer
    Public Property Bundesland As Integer?
    Public Property Aktiv As Integer

    Public Overridable Property Gruppen As Gruppen
    Public Overridable Property Kategorien As Kategorien
    Public Overridable Property Standardbedarfe As ICollection(Of Standardbedarfe)
    Public Overridable Property ADR_SollzeitenAusnahmen As ICollection(Of ADR_SollzeitenAusnahmen)
    Public Overridable Property Tageskompetenzvorlagen As ICollection(Of Tageskompetenzvorlagen)
    Public Overridable Property Sollbedarfe As ICollection(Of Sollbedarfe)
    Public Overridable Property Urlaubssperren As ICollection(Of Urlaubssperren)

End Class
