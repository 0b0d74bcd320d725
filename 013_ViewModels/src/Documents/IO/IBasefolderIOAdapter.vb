' Lists the local files under one base folder or under several at once, returning them as local
' base folder file records.
Namespace Documents.IO
    Public Interface IBasefolderIOAdapter
        Function GetFiles(basefolder As Models.Documents.BaseFolder) As IEnumerable(Of Models.Documents.IO.LocalBasefolderFile)

        Function GetFiles(basefolders As IEnumerable(Of Models.Documents.BaseFolder)) As IEnumerable(Of Models.Documents.IO.LocalBasefolderFile)

    End Interface
End Namespace
