#Region "Imports"

Imports Lorvator.DataModels.HumanResources
Imports Models.TagsManagement
Imports Models.TaskManagement

#End Region

Namespace TaskManagement

    ''' <summary>
    ''' Implements <see cref="ITagsRepository"/> over the Tags table: a read-only list of tags.
    ''' </summary>
    Public Class TagsRepository
#Disable Warning BC40000 ' the old task dialog's interface is obsolete, its unit of work still hands it on
        Implements ITagsRepository

        Private _contextFactory As Func(Of Entities)

        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException("contextFactory")
            _contextFactory = contextFactory
        End Sub

        Public Function GetTags(getDeleted As Boolean, exclude As IEnumerable(Of Guid)) As IList(Of TagData) Implements ITagsRepository.GetTags
#Enable Warning BC40000
            Dim excluded = If(exclude, {}).ToList
            Using context = _contextFactory()
                Return context.TagsSet.Where(Function(x) (getDeleted OrElse Not x.Storno) AndAlso Not excluded.Contains(x.TagUID)) _
                                      .OrderBy(Function(x) x.SortId).ToList _
                                      .Select(Function(x) New TagData With {.TagUID = x.TagUID, .ParentUID = If(x.ParentTagUID, Guid.Empty), .Name = x.Titel, .Color = x.Farbe}).ToList
            End Using
        End Function

    End Class

End Namespace
