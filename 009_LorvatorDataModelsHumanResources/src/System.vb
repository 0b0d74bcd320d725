''' <summary>
''' Defines posts sent from a creator to a recipient, along with link entities that tie a post to
''' events, absences, plans, appointments and time records. It also holds read receipts and answers
''' an employee picks from answer options. Each link class has its own ZuweisungUID key, two Guid
''' foreign keys and a reference to each end. A post can refer to other posts through the nullable
''' ParentUID and RootUID. Two pairs of self-references hold a single post reference and a child
''' collection for these links.
''' </summary>
Public Class Posts

    Public Property PostUID As Guid
    Public Property EmpfängerUID As Guid
    Public Property ErstellerUID As Guid
    ''' <summary>
    ''' Being nullable, ParentUID, RootUID and SymbolUID may be Nothing, meaning no parent, root or
    ''' symbol is set.
    ''' </summary>
    Public Property ParentUID As Guid?
    Public Property RootUID As Guid?
    Public Property SymbolUID As Guid?

    Public Property EmpfängerTyp As Integer
    Public Property Titel As String
    Public Property Text As String
    Public Property Farbe As Integer
    Public Property SmartPostTyp As Integer

    Public Property ErstelltZeitpunkt As Date

    ''' <summary>
    ''' Each collection starts as an empty HashSet, so a new post never has Nothing here. Because
    ''' these classes don't override Equals, adding the same instance twice keeps only one.
    ''' </summary>
    Public Overridable Property PostEvents As ICollection(Of PostEvents) = New HashSet(Of PostEvents)
    Public Overridable Property PostFehlzeiten As ICollection(Of PostFehlzeiten) = New HashSet(Of PostFehlzeiten)
    Public Overridable Property PostLesevermerke As ICollection(Of PostLesevermerke) = New HashSet(Of PostLesevermerke)
    Public Overridable Property PostPläne As ICollection(Of PostPläne) = New HashSet(Of PostPläne)

    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen

    ''' <summary>
    ''' Posts1 with Posts2, and Posts11 with Posts3, form two self-referencing pairs. The code
    ''' doesn't show which pair goes with ParentUID and which with RootUID.
    ''' </summary>
    Public Overridable Property Posts1 As ICollection(Of Posts) = New HashSet(Of Posts)
    Public Overridable Property Posts2 As Posts

    Public Overridable Property Posts11 As ICollection(Of Posts) = New HashSet(Of Posts)
    Public Overridable Property Posts3 As Posts

    Public Overridable Property Symbole As Symbole

    Public Overridable Property PostTermine As ICollection(Of PostTermine) = New HashSet(Of PostTermine)
    Public Overridable Property PostZeiten As ICollection(Of PostZeiten) = New HashSet(Of PostZeiten)

End Class

Public Class PostEvents

    Public Property ZuweisungUID As Guid
    Public Property PostUID As Guid
    Public Property EventUID As Guid

    Public Overridable Property Posts As Posts
    Public Overridable Property Events As Events

End Class

Public Class PostFehlzeiten

    Public Property ZuweisungUID As Guid
    Public Property PostUID As Guid
    Public Property FehlzeitUID As Guid

    Public Overridable Property ADR_Fehlzeiten As ADR_Fehlzeiten
    Public Overridable Property Posts As Posts

End Class

Public Class PostLesevermerke

    ''' <summary>
    ''' EmpfängerUID and ADR_Beschäftigungen identify the reader, and GelesenAm holds when that
    ''' reader read the post.
    ''' </summary>
    Public Property LesevermerkUID As Guid
    Public Property PostUID As Guid
    Public Property EmpfängerUID As Guid
    Public Property GelesenAm As Date

    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
    Public Overridable Property Posts As Posts

End Class

Public Class PostPläne

    Public Property ZuweisungUID As Guid
    Public Property PostUID As Guid
    Public Property PlanUID As Guid

    Public Overridable Property Posts As Posts
    Public Overridable Property Pläne As Pläne

End Class

Public Class PostTermine

    Public Property ZuweisungUID As Guid
    Public Property PostUID As Guid
    Public Property TerminUID As Guid

    Public Overridable Property Posts As Posts
    Public Overridable Property Termine As Termine

End Class

Public Class PostZeiten

    Public Property ZuweisungUID As Guid
    Public Property PostUID As Guid
    Public Property ZeitUID As Guid

    Public Overridable Property Posts As Posts
    Public Overridable Property ADR_Zeiten As ADR_Zeiten

End Class

''' <summary>
''' Unlike the other link classes, this one has no PostUID. It reaches a post only through its
''' answer option.
''' </summary>
Public Class PostAntworten

    Public Property AntwortUID As Guid
    Public Property AntwortOptionUID As Guid
    Public Property BeantworterUID As Guid

    Public Overridable Property Antwortoptionen As Antwortoptionen
    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen

End Class
