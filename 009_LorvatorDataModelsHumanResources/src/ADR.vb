''' <summary>
''' Holds one person record of the human-resources model: scalar fields for identity, contact, birth
''' data, social-security and tax identifiers, visibility scopes and flags, plus navigation
''' properties to related records. The constructor fills every collection-valued navigation property
''' with an empty HashSet. Single-valued references such as Lebensläufe, ADR_Fotos and the FST_
''' organisation properties are not set there and stay Nothing until assigned. The class has no
''' methods beyond the constructor, so any rule linking fields together must be kept by the code
''' that fills them.
''' </summary>
Public Class ADR
    Public Sub New()
        ' Creating the sets here lets callers Add to any collection of a new instance without a
        ' null check; assigning a property later replaces the set instead of merging into it.
        ADR_Beschäftigungen = New HashSet(Of ADR_Beschäftigungen)
        ADR_Beschäftigungen1 = New HashSet(Of ADR_Beschäftigungen)
        ADR_Beschäftigungen2 = New HashSet(Of ADR_Beschäftigungen)
        ADR_Beschäftigungen3 = New HashSet(Of ADR_Beschäftigungen)
        ADR_Beschäftigungen4 = New HashSet(Of ADR_Beschäftigungen)
        ADR_Beschäftigungen5 = New HashSet(Of ADR_Beschäftigungen)
        ADR_Beschäftigungen6 = New HashSet(Of ADR_Beschäftigungen)
        ADR_Familienmitglieder = New HashSet(Of ADR_Familienmitglieder)
        ADR_Fremdbeschäftigungen = New HashSet(Of ADR_Fremdbeschäftigungen)
        ADR_NotwendigeUnterlagen = New HashSet(Of ADR_NotwendigeUnterlagen)
        ADR_Properties = New HashSet(Of ADR_Properties)
        ADR_Interessen = New HashSet(Of ADR_Interessen)
        FST_BedienerZuordnungen = New HashSet(Of FST_BedienerZuordnungen)
        ReservierungsToDos = New HashSet(Of ReservierungsToDos)
        ReservierungsToDos1 = New HashSet(Of ReservierungsToDos)
        ADR_Behinderungsgrade = New HashSet(Of ADR_Behinderungsgrade)
    End Sub

    Public Property MitarbeiterUID As Guid
    Public Property SuchcodePräfix As String
    Public Property Suchcode As Integer
    Public Property Name As String
    Public Property Vorname As String
    Public Property Rufname As String
    Public Property Kürzel As String
    Public Property Strasse As String
    Public Property PLZ As String
    Public Property Ort As String
    Public Property Telefon As String
    Public Property Telefon2 As String
    Public Property Telefon3 As String
    ''' <summary>
    ''' GebDat is the only nullable field here. Nothing means no birth date is known, so callers
    ''' must test HasValue before reading Value.
    ''' </summary>
    Public Property GebDat As Nullable(Of Date)
    ''' <summary>
    ''' Geschlecht can hold only two states, while Anrede and Wahlgeschlecht below are integers
    ''' whose values this class does not define or check.
    ''' </summary>
    Public Property Geschlecht As Boolean
    Public Property VOSA As String
    Public Property NAZU As String
    Public Property TITEL As String
    Public Property LDKZ As String
    Public Property ADRZU As String
    Public Property GBNA As String
    Public Property GBVOSA As String
    Public Property GBNAZU As String
    Public Property GBOT As String
    Public Property GBLD As String
    Public Property VSNR As String
    Public Property EUVSNR As String
    Public Property LohnManagerAustausch As Boolean
    Public Property SMS As String
    Public Property PlanSMS As Boolean
    Public Property Email As String
    Public Property PlanEmail As Boolean
    Public Property Email2 As String
    Public Property Facebook As String
    Public Property FacebookPosten As Boolean
    Public Property Google As String
    Public Property GooglePosten As Boolean
    Public Property OWAAnmeldename As String
    Public Property OWAPasswort As String
    Public Property Notiz As String
    Public Property Hobbies As String
    Public Property Wünsche As String
    Public Property ZieleBeruf As String
    Public Property ZielePrivat As String
    ''' <summary>
    ''' These three GUIDs are stored apart from the FST_Firmen, FST_Betriebe and FST_Abteilungen
    ''' references further down. Setting one does not update the other, so code that changes a scope
    ''' must keep both in step.
    ''' </summary>
    Public Property SichtbarkeitFirmaUID As Guid
    Public Property SichtbarkeitBetriebUID As Guid
    Public Property SichtbarkeitAbteilungUID As Guid
    Public Property Storno As Boolean
    Public Property StimmeUID As Guid
    Public Property SteuerId As String
    Public Property Ausweisnummer As String
    Public Property Anrede As Integer
    Public Property Wahlgeschlecht As Integer

    ''' <summary>
    ''' Navigation properties are Overridable, so a derived class can replace their getters and
    ''' setters. This reference and the other single ones start as Nothing.
    ''' </summary>
    Public Overridable Property Lebensläufe As Lebensläufe
    ''' <summary>
    ''' The seven ADR_Beschäftigungen collections share one element type and differ only by property
    ''' name. Code that adds an employment must pick the matching one, because nothing here routes
    ''' an item to a particular set.
    ''' </summary>
    Public Overridable Property ADR_Beschäftigungen As ICollection(Of ADR_Beschäftigungen)
    Public Overridable Property ADR_Beschäftigungen1 As ICollection(Of ADR_Beschäftigungen)
    Public Overridable Property ADR_Beschäftigungen2 As ICollection(Of ADR_Beschäftigungen)
    Public Overridable Property ADR_Beschäftigungen3 As ICollection(Of ADR_Beschäftigungen)
    Public Overridable Property ADR_Beschäftigungen4 As ICollection(Of ADR_Beschäftigungen)
    Public Overridable Property ADR_Beschäftigungen5 As ICollection(Of ADR_Beschäftigungen)
    Public Overridable Property ADR_Beschäftigungen6 As ICollection(Of ADR_Beschäftigungen)
    Public Overridable Property ADR_Familienmitglieder As ICollection(Of ADR_Familienmitglieder)
    Public Overridable Property ADR_Fotos As ADR_Fotos
    Public Overridable Property ADR_Fremdbeschäftigungen As ICollection(Of ADR_Fremdbeschäftigungen)
    Public Overridable Property FST_Abteilungen As FST_Abteilungen
    Public Overridable Property FST_Betriebe As FST_Betriebe
    Public Overridable Property FST_Firmen As FST_Firmen
    Public Overridable Property ADR_NotwendigeUnterlagen As ICollection(Of ADR_NotwendigeUnterlagen)
    Public Overridable Property ADR_Properties As ICollection(Of ADR_Properties)
    Public Overridable Property ADR_Interessen As ICollection(Of ADR_Interessen)
    Public Overridable Property FST_BedienerZuordnungen As ICollection(Of FST_BedienerZuordnungen)
    ''' <summary>
    ''' Like the numbered employment sets, ReservierungsToDos and ReservierungsToDos1 hold the same
    ''' type and are told apart only by their names.
    ''' </summary>
    Public Overridable Property ReservierungsToDos As ICollection(Of ReservierungsToDos)
    Public Overridable Property ReservierungsToDos1 As ICollection(Of ReservierungsToDos)
    Public Overridable Property ADR_Behinderungsgrade As ICollection(Of ADR_Behinderungsgrade)

End Class
