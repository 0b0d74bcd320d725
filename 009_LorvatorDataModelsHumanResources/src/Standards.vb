' Entity Framework entity classes, mapped by data annotations to the standard-requirement detail
' and filter tables and to the standard money-account and SmartDoc tables. Each class has a Guid
' key stored in a column named UID, and the database generates that value on insert, so code
' creating a row leaves the key unset. Most classes point to a Standardbedarfe parent through an
' Overridable navigation property, which lets Entity Framework substitute lazy-loading proxies.
' StandardSmartdocs and StandardSmartdocEreignisse form a parent and child pair: one document
' holds many event assignments.
Imports System.ComponentModel.DataAnnotations
Imports System.ComponentModel.DataAnnotations.Schema

<Table("Standardbedarfe_Details")>
Public Class StandardbedarfeDetails

    ''' <summary>
    ''' The property is named after the requirement but maps to this table's own UID key column.
    ''' </summary>
    <Key, DatabaseGenerated(DatabaseGeneratedOption.Identity), Column("UID")> Public Property StandardbedarfUID As Guid
    Public Property Wochentag As Integer
    Public Property Aktiv As Boolean
    Public Property Anzahl As Integer
    ''' <summary>
    ''' Von and Bis are stored as SQL time columns, and Nothing is written as NULL.
    ''' </summary>
    <Column(TypeName:="time")> Public Property Von As TimeSpan?
    <Column(TypeName:="time")> Public Property Bis As TimeSpan?
    Public Property Pause As Double
    Public Property Notiz As String

    Public Overridable Property Standardbedarfe As Standardbedarfe

End Class

<Table("Standardbedarfe_FilterAnforderungen")>
Public Class StandardbedarfsfilterAnforderungen

    <Key, DatabaseGenerated(DatabaseGeneratedOption.Identity), Column("UID")> Public Property StandardbedarfsfilterAnforderungUID As Guid
    ''' <summary>
    ''' The explicit column name equals the property name, so it gives the same mapping as the
    ''' default.
    ''' </summary>
    <Column("StandardbedarfUID")> Public Property StandardbedarfUID As Guid
    ''' <summary>
    ''' Competence and property filters each carry a nullable Guid plus a Min and Max pair stored as
    ''' plain doubles.
    ''' </summary>
    Public Property KompetenzUID As Guid?
    Public Property KompetenzMin As Double
    Public Property KompetenzMax As Double
    Public Property EigenschaftUID As Guid?
    Public Property EigenschaftMin As Double
    Public Property EigenschaftMax As Double

    Public Overridable Property Standardbedarfe As Standardbedarfe

End Class

<Table("Standardbedarfe_FilterSondertage")>
Public Class StandardbedarfsfilterSondertage

    <Key, DatabaseGenerated(DatabaseGeneratedOption.Identity), Column("UID")> Public Property StandardbedarfsfilterSondertagUID As Guid
    Public Property StandardbedarfUID As Guid
    Public Property SondertagUID As Guid
    ''' <summary>
    ''' Kategorie and Gruppe are nullable Guids, so Nothing is stored as NULL.
    ''' </summary>
    Public Property Kategorie As Guid?
    Public Property Gruppe As Guid?
    Public Property Bemerkung As String

    Public Overridable Property Standardbedarfe As Standardbedarfe

End Class

<Table("Standardbedarfe_FilterTagesdaten")>
Public Class StandardbedarfsfilterTagesdaten

    <Key, DatabaseGenerated(DatabaseGeneratedOption.Identity), Column("UID")> Public Property StandardbedarfsfilterTagesdatenUID As Guid
    Public Property StandardbedarfUID As Guid
    ''' <summary>
    ''' The daily-data filter combines a day class with ranges over planned turnover and day points.
    ''' </summary>
    Public Property Tagesklasse As Integer
    Public Property PlanumsatzMin As Double
    Public Property PlanumsatzMax As Double
    Public Property TagespunktMin As Integer
    Public Property TagespunkteMax As Integer
    Public Property Bemerkung As String

    Public Overridable Property Standardbedarfe As Standardbedarfe

End Class

<Table("Standardbedarfe_FilterTagesinformationen")>
Public Class StandardbedarfsfilterTagesinformationen

    <Key, DatabaseGenerated(DatabaseGeneratedOption.Identity), Column("UID")> Public Property StandardbedarfsfilterTagesinformation As Guid
    Public Property StandardbedarfUID As Guid
    Public Property Infotyp As Guid
    Public Property Kategorie As Guid?
    Public Property Gruppe As Guid?
    Public Property InfotypMin As Double
    Public Property InfotypMax As Double
    Public Property Bemerkung As String

    Public Overridable Property Standardbedarfe As Standardbedarfe

End Class

<Table("Standardbedarfe_FilterZeiträume")>
Public Class StandardbedarfsfilterZeiträume

    <Key, DatabaseGenerated(DatabaseGeneratedOption.Identity), Column("UID")> Public Property StandardbedarfsfilterZeitraumUID As Guid
    Public Property StandardbedarfUID As Guid
    Public Property ZeitraumUID As Guid
    Public Property Kategorie As Guid?
    Public Property Gruppe As Guid?
    Public Property Bemerkung As String

    Public Overridable Property Standardbedarfe As Standardbedarfe

End Class

<Table("Standardgeldkonten")>
Public Class StandardGeldkonten

    <Key, DatabaseGenerated(DatabaseGeneratedOption.Identity), Column("UID")> Public Property ZuweisungUID As Guid
    ''' <summary>
    ''' A row assigns one money account to an object identified by ObjectUID and the integer
    ''' ObjektTyp, and SortId orders these assignments.
    ''' </summary>
    Public Property GeldkontoUID As Guid
    Public Property ObjektUID As Guid
    Public Property ObjektTyp As Integer
    Public Property SortId As Integer

    Public Overridable Property Geldkonten As Geldkonten

End Class

<Table("StandardSmartDocs")>
Public Class StandardSmartdocs

    <Key, DatabaseGenerated(DatabaseGeneratedOption.Identity), Column("UID")> Public Property SmartdocUID As Guid
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    ''' <summary>
    ''' The validity bounds are nullable dates, and Nothing is stored as NULL.
    ''' </summary>
    Public Property GültigAb As Date?
    Public Property GültigBis As Date?
    Public Property SmartDoc As String
    Public Property Ablegen As Boolean
    Public Property AblageUnterordner As String
    Public Property AblageDateiname As String
    ''' <summary>
    ''' Nullable integer, so the base folder may be absent.
    ''' </summary>
    Public Property AblageBasisordner As Integer?

    ''' <summary>
    ''' Starting with an empty HashSet lets callers add events to a new document without a null
    ''' check. The event class does not override Equals, so the set tells items apart by reference,
    ''' and two objects with equal fields can both be added.
    ''' </summary>
    Public Overridable Property StandardSmartdocEreignisse As ICollection(Of StandardSmartdocEreignisse) = New HashSet(Of StandardSmartdocEreignisse)

End Class

<Table("StandardSmartDoc_Ereignisse")>
Public Class StandardSmartdocEreignisse

    <Key, DatabaseGenerated(DatabaseGeneratedOption.Identity), Column("UID")> Public Property ZuweisungUID As Guid
    Public Property SmartdocUID As Guid
    ''' <summary>
    ''' Each row links one document, through SmartdocUID, to one integer event id.
    ''' </summary>
    Public Property EreignisId As Integer

    Public Overridable Property StandardSmartdocs As StandardSmartdocs

End Class
