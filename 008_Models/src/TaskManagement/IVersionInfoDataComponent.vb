Namespace TaskManagement

    ''' <summary>
    ''' Basis-Interface für den Zugriff auf Versionsinformationen eines Tasks
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface IVersionInfoDataComponent

        ''' <summary>
        ''' Same repository type as the VersionInfo property of both task units of work.
        ''' </summary>
        ReadOnly Property VersionInfos As IVersionInfoRepository

    End Interface

End Namespace
