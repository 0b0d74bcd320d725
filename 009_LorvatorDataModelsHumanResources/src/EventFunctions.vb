Imports System.Data.Entity

''' <summary>
''' Function entry belonging to one event, stored as an Entity Framework entity. EventUID is
''' required, while the department, contact, editor, location, group, category, team and type keys
''' are nullable and so optional. Entries can be nested through ParentUID. EventFunctions1 and
''' EventFunctions2 both point back to this same type, one as a collection and one as a single row.
''' </summary>
Public Class EventFunctions
    Public Property FunctionUID As Guid
    Public Property AbteilungUID As Guid?
    Public Property AnsprechpartnerUID As Guid?
    Public Property BearbeiterUID As Guid?
    Public Property BetriebUID As Guid?
    Public Property GruppeUID As Guid?
    Public Property KategorieUID As Guid?
    Public Property ParentUID As Guid?
    Public Property TeamUID As Guid?
    Public Property TypUID As Guid?
    Public Property Bis As Date?
    Public Property SortId As Int32
    Public Property Status As Int32
    Public Property Von As Date?
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property Text As String
    Public Property Farbe As Int32
    Public Property EventUID As Guid
    Public Overridable Property ADR_Beschäftigungen As ADR_Beschäftigungen
    Public Overridable Property Ansprechpartner As Ansprechpartner
    ''' <summary>
    ''' Starts as an empty HashSet, so children can be added to a newly constructed instance before
    ''' anything is loaded; the set also rejects adding the same object twice.
    ''' </summary>
    Public Overridable Property EventFunctions1 As ICollection(Of EventFunctions) = New HashSet(Of EventFunctions)
    Public Overridable Property EventFunctions2 As EventFunctions
    Public Overridable Property FST_Abteilungen As FST_Abteilungen
    Public Overridable Property FST_Betriebe As FST_Betriebe
    Public Overridable Property FST_Teams As FST_Teams
    Public Overridable Property Gruppen As Gruppen
    Public Overridable Property Kategorien As Kategorien
    Public Overridable Property Typen As Typen
    Public Overridable Property Events As Events
End Class
