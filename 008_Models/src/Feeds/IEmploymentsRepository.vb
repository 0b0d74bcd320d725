Imports HumanResourcesEnums
Namespace Feeds

    ''' <summary>
    ''' Repository for <see cref="IReadOnlyEmployment">employments</see>.
    ''' </summary>
    ''' <remarks>
    ''' This repository is placed to feeds.
    ''' Since this is a seperated. A own interface has been created.
    ''' </remarks>
    Public Interface IEmploymentsRepository

        ''' <summary>
        ''' Liefert die Anstellung zur gegeben Einsatz-ID
        ''' </summary>
        Function GetItem(ByVal id As Guid) As [Employment]

        ''' <summary>
        ''' Liefert alle Anstellungen mit den gegebenen Einsatz-Ids
        ''' </summary>
        Function GetItems(ByVal ids As IEnumerable(Of Guid)) As IEnumerable(Of [Employment])


        ''' <summary>
        ''' Gibt alle derzeit gültigen Anstellungen zurück;
        ''' Alle nicht gekündigten meinetwegen
        ''' </summary>
        Function GetCurrentEmployments() As IEnumerable(Of Employment)

    End Interface
End Namespace
