Namespace Feeds
    ''' <summary>
    ''' Die Daten für das Feature Feeds
    ''' </summary>
    ''' <remarks>
    ''' Man stelle sich eine Datenkomponente als Koffer sozusagen vor. 
    ''' Der Koffer commponent einfach die benötigten Daten bereitstellen und
    ''' kennt KEINE Beziehungen und Eigenschaften selbst.
    ''' Man kann die Komponente als ein Context sehen, auf der die Daten für das
    ''' Feature kann man "Feature" bezeichnen.
    ''' Anwendung für die Datenkomponente ist z.B. Inits, Ladefunktion und Speicherfunktion
    ''' </remarks>
    Public Interface IFeedsDataComponent

        ''' <summary>
        ''' Tabelle tblEinsatzFeeds
        ''' </summary>
        ReadOnly Property Feeds() As IFeedsRepository
    End Interface
End Namespace
