Imports Models.Repositories

Namespace Support

    ''' <summary>Repository for access to support entries</summary>
    Public Interface ISupportEntrysRepository

        ''' <summary>This function a new SupportEntry to this repository.</summary>
        ''' <param name="entry">Datatyp: models.support.SupportEntry</param>
        Sub Add(ByVal entry As SupportEntry)

        ''' <summary>Tracing changes on a object.</summary>
        ''' <param name="entry">Datatyp: models.supportentry</param>
        Sub MarkAsChanged(ByVal entry As SupportEntry)

        ''' <summary>Removes a SupportEntry from this repository.</summary>
        ''' <param name="entry">Datatyp: models.support.SupportEntry</param>
        Sub Delete(ByVal entry As SupportEntry)

        ''' <summary>resets all changes of the repositroy.</summary>
        Sub ClearChanges()
        ''' <summary>Saves the changes of this repository</summary>
        Sub SaveChanges()

        ''' <summary>Get a single supportentry by id</summary>
        ''' <param name="id">Datatype: guid</param>
        ''' <returns>model.support.SupportEntry</returns>
        Function GetSupportEntry(ByVal id As Guid) As SupportEntry

        ''' <summary>Returns a list with support entrys</summary>
        ''' <param name="query">Datatype: Models.Repositories.IQuery(Of output of function is Models.Support.SupportEntry)</param>
        ''' <returns>Datatype: IEnumerable(Of models.support.SupportEntry)</returns>
        Function GetSupportEntrys(ByVal query As IQuery(Of SupportEntry)) As IEnumerable(Of SupportEntry)
    End Interface
End Namespace
