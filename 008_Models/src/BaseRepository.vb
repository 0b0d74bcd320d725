''' <summary>
''' The adding part that a repository shares with its specialised interface.
''' </summary>
Public Interface BaseRepository(Of T)
    Sub Add(ByVal item As T)
End Interface
