Imports System.Data.Entity

''' <summary>
''' An icon in four sizes: SymbolKlein, SymbolMittel, SymbolGroß and SymbolSehrGroß. Each is a
''' raw Byte array without a length limit and is Nothing until set. Many other entity types
''' point at one icon through the collections below.
''' </summary>
Public Class Symbole

    ''' <summary>
    ''' Every collection starts as an empty HashSet so items can be added to a new, unsaved icon
    ''' without a null check. A navigation collection added below needs its own line here, or it
    ''' stays Nothing on instances created with New.
    ''' </summary>
    Public Sub New()
        Me.Stellenanforderungen = New HashSet(Of Stellenanforderungen)()
        Me.Länder = New HashSet(Of Länder)()
        Me.Sprachen = New HashSet(Of Sprachen)()
        Me.Typen = New HashSet(Of Typen)()
        Me.TaskKontexte = New HashSet(Of TaskKontexte)()
        Me.FST_Projekte = New HashSet(Of FST_Projekte)()
        Me.Sprints = New HashSet(Of Sprints)()
        Me.TaskGoals = New HashSet(Of TaskGoals)()
        Me.CockpitElemente = New HashSet(Of CockpitElemente)()
        Me.GLKonten = New HashSet(Of GLKonten)()
        Me.Konten = New HashSet(Of Konten)()
        Me.Geldkonten = New HashSet(Of Geldkonten)()
        Me.Antwortoptionen = New HashSet(Of Antwortoptionen)()
        Me.Posts = New HashSet(Of Posts)()
        Me.Statuswerte = New HashSet(Of Statuswerte)()
        Me.Sticker = New HashSet(Of Sticker)()
    End Sub

''' <summary>
''' Primärschlüssel
''' </summary>
''' <value>SymbolUID ist der Primärschlüssel für Symbole</value>
''' <returns>SymbolUID ist der Primärschlüssel für Symbole</returns>
''' <remarks>SymbolUID ist der Primärschlüssel für Symbole</remarks>
Public Property SymbolUID() As System.Guid

    ''' <value>SymbolKlein wird als Bildfeld gespeichert.</value>
    ''' <returns>SymbolKlein repräsentiert das Symbole-SymbolKlein</returns>
    ''' <remarks>SymbolKlein hat keine maximale Länge. (Attribut ist laut Design nicht nötig)</remarks>
Public Property SymbolKlein() As Byte()

    ''' <value>SymbolMittel wird als Bildfeld gespeichert.</value>
    ''' <returns>SymbolMittel repräsentiert das Symbole-SymbolMittel</returns>
    ''' <remarks>SymbolMittel hat keine maximale Länge. (Attribut ist laut Design nicht nötig)</remarks>
Public Property SymbolMittel() As Byte()

    ''' <value>SymbolGroß wird als Bildfeld gespeichert.</value>
    ''' <returns>SymbolGroß repräsentiert das Symbole-SymbolGroß</returns>
    ''' <remarks>SymbolGroß hat keine maximale Länge. (Attribut ist laut Design nicht nötig)</remarks>
Public Property SymbolGroß() As Byte()

    ''' <value>Bezeichnung wird als Textfeld gespeichert.</value>
    ''' <returns>Bezeichnung repräsentiert das Symbole-Bezeichnung</returns>
    ''' <remarks>Bezeichnung verfügt über eine maximale Länge von 32 Zeichen und ist als Pflichtfeld deklariert.</remarks>
Public Property Bezeichnung() As String

    ''' <value>SymbolSehrGroß wird als Bildfeld gespeichert.</value>
    ''' <returns>SymbolSehrGroß repräsentiert das Symbole-SymbolSehrGroß</returns>
    ''' <remarks>SymbolSehrGroß hat keine maximale Länge. (Attribut ist laut Design nicht nötig)</remarks>
Public Property SymbolSehrGroß() As Byte()

    ''' <summary>
    ''' Overridable allows Entity Framework lazy-loading and change-tracking proxies. An
    ''' instance created with New is not such a proxy, so its collections hold only what the
    ''' constructor and the caller put in them.
    ''' </summary>
    Public Overridable Property Stellenanforderungen() As ICollection(Of Stellenanforderungen)
    Public Overridable Property Länder() As ICollection(Of Länder)
    Public Overridable Property Sprachen() As ICollection(Of Sprachen)
    Public Overridable Property Typen() As ICollection(Of Typen)
    Public Overridable Property TaskKontexte() As ICollection(Of TaskKontexte)
    Public Overridable Property FST_Projekte() As ICollection(Of FST_Projekte)
    Public Overridable Property Sprints() As ICollection(Of Sprints)
    Public Overridable Property TaskGoals() As ICollection(Of TaskGoals)
    Public Overridable Property CockpitElemente() As ICollection(Of CockpitElemente)
    Public Overridable Property GLKonten() As ICollection(Of GLKonten)
    Public Overridable Property Konten() As ICollection(Of Konten)
    Public Overridable Property Geldkonten() As ICollection(Of Geldkonten)
    Public Overridable Property Antwortoptionen() As ICollection(Of Antwortoptionen)
    Public Overridable Property Posts() As ICollection(Of Posts)
    Public Overridable Property Statuswerte() As ICollection(Of Statuswerte)
    Public Overridable Property Sticker() As ICollection(Of Sticker)

End Class
