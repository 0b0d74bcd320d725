Imports Models.Infoboard

Namespace LoginLogging
    ''' <summary>
    ''' Repository für Login-Codes
    ''' </summary>
    Public Interface ILoginCodesRepository

        ''' <summary>
        ''' Add, Delete and MarkAsChanged only record changes in this repository. SaveChanges writes
        ''' them and ClearChanges discards them.
        ''' </summary>
        Sub Add(ByVal item As LoginCode)
        Sub Delete(ByVal item As LoginCode)
        Sub MarkAsChanged(ByVal item As LoginCode)

        Sub ClearChanges()
        Sub SaveChanges()

        ''' <summary>
        ''' Einen Login-Code zurückgeben
        ''' </summary>
        ''' <param name="id">Id</param>
        ''' <returns>Login-Code</returns>
        Function GetLoginCode(ByVal id As Guid) As LoginCode

        ''' <summary>
        ''' Login-Codes zurückgeben
        ''' </summary>
        ''' <returns>Login-Codes</returns>
        Function GetLoginCodes(ByVal ids As IEnumerable(Of Guid)) As IEnumerable(Of LoginCode)

    End Interface
End Namespace
