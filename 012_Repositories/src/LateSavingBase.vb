Public MustInherit Class LateSavingBase
    Implements Models.Repositories.ILateSavingRepository

    ''' <summary>
    ''' Determines if a late saver is used instead of in-place saving.
    ''' </summary>
    Public Property HasLateSaver As Boolean Implements Models.Repositories.ILateSavingRepository.HasLateSaver

    ''' <summary>
    ''' Save changes manually (when in delayed / late saving mode.
    ''' </summary>
    Public Sub LateSaveChanges() Implements Models.Repositories.ILateSavingRepository.LateSaveChanges
        HandleSaveChanges(True)
    End Sub

    ''' <summary>
    ''' Saves all changes of the repo if lateSave is true or if the repository has no late saving. 
    ''' </summary>
    Protected Sub HandleSaveChanges(Optional lateSave As Boolean = False)
        ' Writes when called from LateSaveChanges, or on every call when no late saver is set;
        ' with a late saver set, ordinary calls write nothing.
        If lateSave OrElse (Not lateSave AndAlso Not HasLateSaver) Then SaveData()
    End Sub

    ''' <summary>
    ''' Called only through HandleSaveChanges, which decides whether a write happens now.
    ''' </summary>
    Public MustOverride Sub SaveData()

End Class
