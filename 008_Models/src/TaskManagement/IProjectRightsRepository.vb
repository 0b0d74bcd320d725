Namespace TaskManagement

    ''' <summary>
    ''' Repository für den Zugriff auf die Berechtigung eines zugewiesenen Mitarbeiters auf Projekte.
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface IProjectRightsRepository

        ''' <summary>
        ''' Gibt eine Auflistung alle Projekte zurück, auf die der Mitarbeiter zugreifen darf bzw. in die er innerhalb von OpenSesame aktiv arbeiten kann.
        ''' </summary>
        ''' <returns>ProjectRights</returns>
        ''' <remarks></remarks>
        Function GetProjectRights(ByVal employmentUID As Nullable(Of Guid)) As IEnumerable(Of ProjectRights)

    End Interface

End Namespace
