Imports HumanResourcesEnums

Namespace TreeLists

    ''' <summary>
    ''' One task list. Editor, observer, creator, type, category and group each appear as a key plus
    ''' display fields, and nothing here keeps the display fields in step with the key.
    ''' </summary>
    Public Class TreeList

#Region "Properties"
        ''' <summary>
        ''' Key of the list. TreeListItem carries a nullable TreeListUID of the same type, so an
        ''' item may exist without a list.
        ''' </summary>
        Public Property TreeListUID As Guid
        ''' <summary> 
        ''' Bezeichnung der Liste
        ''' </summary> 
        Public Property Titel As String

        ''' <summary> 
        ''' Kurzname der Liste
        ''' </summary> 
        Public Property ShortName As String

        ''' <summary> 
        ''' Sortierreihenfolge der Liste wenn project.ListsSchowInMydayOverview = true
        ''' </summary> 
        Public Property SortId As Integer

        ''' <summary> 
        ''' Listenfarbe
        ''' </summary> 
        Public Property Color As Integer

        ''' <summary> 
        ''' Listenbeschreibung
        ''' </summary> 
        Public Property Note As String

        ''' <summary> 
        ''' Bearbeiter der Liste
        ''' </summary> 
        Public Property EditorUID As Guid?

        ''' <summary> 
        ''' Bearbeiter der Liste
        ''' </summary> 
        Public Property EditorShortName As String

        ''' <summary> 
        ''' Bearbeiter der Liste
        ''' </summary> 
        Public Property EditorName As String

        ''' <summary> 
        ''' Beobachter der Liste
        ''' </summary> 
        Public Property ObserverUID As Guid?
        ''' <summary> 
        ''' Beobachter der Liste
        ''' </summary> 
        Public Property ObserverShortName As String
        ''' <summary> 
        ''' Beobachter der Liste
        ''' </summary> 
        Public Property ObserverName As String


        ''' <summary> 
        ''' Erstellbenutzer
        ''' </summary> 
        Public Property CreatorUID As Guid?
        ''' <summary> 
        ''' Erstellbenutzer
        ''' </summary> 
        Public Property CreatorShortName As String

        ''' <summary> 
        ''' Erstelldatum
        ''' </summary> 
        Public Property CreationDate As DateTime

        ''' <summary> 
        ''' Verknüpfter Listentyp
        ''' </summary> 
        Public Property TypeUID As Guid?
        ''' <summary> 
        ''' Verknüpfter Listentyp
        ''' </summary> 
        Public Property TypeName As String
        ''' <summary> 
        ''' Icon des Listentyps
        ''' </summary> 
        Public Property TypeIcon As Byte()

        ''' <summary> 
        ''' Verknüpfte Listenkategorie
        ''' </summary> 
        Public Property CategoryUID As Guid?
        ''' <summary> 
        ''' Verknüpfte Listenkategorie
        ''' </summary> 
        Public Property CategoryName As String

        ''' <summary> 
        ''' Verknüpfte Listengruppe
        ''' </summary> 
        Public Property GroupUID As Guid?
        ''' <summary> 
        ''' Verknüpfte Listengruppe
        ''' </summary> 
        Public Property GroupName As String

        ''' <summary> 
        ''' Auswertung, ob Liste für Nacharbeit markiert ist. 
        ''' </summary> 
        Public Property TreeTyp As TreeListTyp

        ''' <summary> 
        ''' Status der Liste 
        ''' </summary> 
        Public Property State As TreeListStatus

        ''' <summary> 
        ''' Anzeige der Liste in der MyDay-Uebersicht
        ''' </summary> 
        Public Property MyDay As TreeListMyDay

        ''' <summary> 
        ''' Liste dient als Vorlage
        ''' </summary> 
        Public Property Template As TreeListVorlage

        ''' <summary> 
        ''' Enthält die Sichtbarkeit einer Liste
        ''' </summary> 
        ''' <remarks>
        ''' Anbindung an den Sichtbarkeitszähler
        ''' </remarks>
        Public Property Visibility As Sichtbarkeitslevel


        '''<summary>
        ''' bestimmt werlche Tabelle validiert wird( z.B. MyProjectLinks, Documents, etc.)
        '''</summary>
        Public Property LinkTyp As TreeListLinkTyp

        '''<summary>
        ''' bestimmt welcher Eintrag in der validierten Tabelle validiert wird
        '''</summary>
        Public Property LinkUID As Guid

#End Region

    End Class

End Namespace
