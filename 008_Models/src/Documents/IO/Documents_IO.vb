' Builds an in-memory tree of local folders and carries file and document data between storage and
' callers. LocalDirectory reads the whole folder tree eagerly when it is constructed, recursing
' through subfolders with an optional depth limit. Each node keeps its parent, its own depth and
' the greatest depth found below it. Its QueryDirectories overloads walk that already-built tree
' rather than the disk. LocalFile holds a file's name, extension, bytes and path, and
' LocalBasefolderFile copies one and adds base folder details. DocumentBase carries a document's
' bytes, link and base folder data, and can report itself readable only once SetRequiredData has
' supplied a base folder and an existence check.
Imports System.IO
Imports HumanResourcesEnums

Namespace Documents.IO

    ''' <summary>
    ''' Representiert einen Ordner im Lokalen FileSystem
    ''' </summary>
    Public Class LocalDirectory : Implements IDirectory
        Private _name As String
        Private _path As String
        Private _exists As Boolean
        ''' <summary>
        ''' Never Nothing once construction finishes: every branch of Fill, including the Catch,
        ''' assigns a list or an empty array.
        ''' </summary>
        Private _subDirectories As IEnumerable(Of LocalDirectory)
        Private _depth As Integer
        Private _parent As LocalDirectory
        ''' <summary>
        ''' Deepest DepthLevel in this node's subtree, itself included; a leaf holds its own depth.
        ''' </summary>
        Private _maxDepth As Integer

        ''' <summary>
        ''' Creates a root node at depth 0 without a parent; a maxDepth of Nothing loads every
        ''' nesting level.
        ''' </summary>
        Public Shared Function Create(directoryPath As String, Optional loadSubfolders As Boolean = True, Optional maxDepth As Integer? = Nothing) As LocalDirectory
            Return New LocalDirectory(directoryPath, loadSubfolders, maxDepth)
        End Function
        ''' <summary>
        ''' Used only by Fill to build children, passing the child's depth and this node as its
        ''' parent.
        ''' </summary>
        Private Shared Function Create(directoryPath As String, depth As Integer, parent As LocalDirectory, Optional loadSubfolders As Boolean = True, Optional maxDepth As Integer? = Nothing) As LocalDirectory
            Return New LocalDirectory(directoryPath, depth, parent, loadSubfolders, maxDepth)
        End Function

        Public Sub New(directoryPath As String, Optional loadSubfolders As Boolean = True, Optional maxDepth As Integer? = Nothing)
            Fill(directoryPath, 0, Nothing, loadSubfolders, maxDepth)
        End Sub
        Private Sub New(directoryPath As String, depth As Integer, parent As LocalDirectory, Optional loadSubfolders As Boolean = True, Optional maxDepth As Integer? = Nothing)
            Fill(directoryPath, depth, parent, loadSubfolders, maxDepth)
        End Sub

        ''' <summary>
        ''' Shared by both constructors, and the recursive subfolder load happens here too, so a
        ''' root's constructor returns only after the whole tree below it has been read.
        ''' </summary>
        Private Sub Fill(directoryPath As String, depth As Integer, parent As LocalDirectory, Optional loadSubfolders As Boolean = True, Optional maxDepth As Integer? = Nothing)
            _path = directoryPath
            _depth = depth
            _parent = parent
            ' This runs before the subfolders are loaded. Each descendant created afterwards
            ' raises this node and its ancestors to its own depth when that is deeper, so the
            ' final value is the greatest depth in the tree.
            _maxDepth = depth
            Dim ancestor = parent
            ' Walks upward and stops at the first ancestor already at least this deep. Example: a
            ' new node at depth 3 whose parent and grandparent hold 2 raises both to 3, and the
            ' root too if it holds less than 3.
            While ancestor IsNot Nothing AndAlso ancestor._maxDepth < depth
                ancestor._maxDepth = depth
                ancestor = ancestor._parent
            End While
            Try
                Dim directoryInfo = New System.IO.DirectoryInfo(directoryPath)
                _name = directoryInfo.Name
                _exists = directoryInfo.Exists

                ' The test is strictly less-than, so a node whose depth equals the limit still
                ' loads its children. Example: with maxDepth 1, the root loads depth 1, those
                ' nodes load depth 2, and the nodes at depth 2 stop with no children.
                Dim hasReachedMaxDepth = (maxDepth.HasValue AndAlso maxDepth.Value < depth)

                If _exists AndAlso loadSubfolders AndAlso Not hasReachedMaxDepth Then
                    ' ToList builds every child, and through each child's Fill its whole subtree,
                    ' now and only once; without it each enumeration of Subdirectories would
                    ' re-run the Select and create new nodes from the disk again. Each child
                    ' passes on the same loadSubfolders and maxDepth values.
                    _subDirectories = (System.IO.Directory.GetDirectories(directoryPath) _
                                       .Select(Function(d) LocalDirectory.Create(d, depth + 1, Me, loadSubfolders, maxDepth))) _
                                       .ToList
                Else
                    ' Missing folders and folders that are not to be expanded get an empty array
                    ' rather than Nothing, so callers can enumerate without checks.
                    _subDirectories = New LocalDirectory() {}
                End If
            Catch ex As Exception
                ' Any failure ends up here, including a blank or invalid path or denied access
                ' while listing subfolders. If the folder could not be read at all, its name is
                ' replaced; otherwise its real name and existence are kept. This node keeps no
                ' children.
                If _name Is Nothing Then
                    _name = "Not Found"
                    _exists = False
                End If
                _subDirectories = New LocalDirectory() {}
            End Try
        End Sub

        Public ReadOnly Property Name As String Implements IDirectory.Name
            Get
                Return _name
            End Get
        End Property

        Public ReadOnly Property Typ As DirectoryTyp Implements IDirectory.Typ
            Get
                Return DirectoryTyp.LocalFileSystem
            End Get
        End Property
        ''' <summary>
        ''' Returns the path exactly as it was passed to the constructor, not as DirectoryInfo would
        ''' normalise it.
        ''' </summary>
        Public ReadOnly Property NavigationValue As String Implements IDirectory.NavigationValue
            Get
                Return _path
            End Get
        End Property

        Public ReadOnly Property Exists As Boolean Implements IDirectory.Exists
            Get
                Return _exists
            End Get
        End Property

        ''' <summary>
        ''' Empty when the folder is missing, loading was switched off, the depth limit stopped it,
        ''' or listing failed.
        ''' </summary>
        Public ReadOnly Property Subdirectories As IEnumerable(Of LocalDirectory)
            Get
                Return _subDirectories
            End Get
        End Property

        Public ReadOnly Property DepthLevel As Integer Implements IDirectory.DepthLevel
            Get
                Return _depth
            End Get
        End Property

        Public ReadOnly Property Parent As LocalDirectory
            Get
                Return _parent
            End Get
        End Property

        ''' <summary>
        ''' The setter pushes the value up through every ancestor via their own setters, ending at
        ''' the root or at the first ancestor that already holds it; unlike the loop in Fill, it
        ''' assigns the value even when it is smaller.
        ''' </summary>
        Public Property MaxDepth As Integer
            Get
                Return _maxDepth
            End Get
            Set(value As Integer)
                If _maxDepth <> value Then
                    _maxDepth = value
                    If _parent IsNot Nothing Then
                        _parent.MaxDepth = value
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Hands the same list to IDirectory callers; IEnumerable(Of T) is covariant, so no copy is
        ''' needed.
        ''' </summary>
        Private ReadOnly Property subdirectoriesICompatible As IEnumerable(Of IDirectory) Implements IDirectory.Subdirectories
            Get
                Return _subDirectories
            End Get
        End Property

        ''' <summary>
        ''' Searches the loaded tree, not the disk, and returns matches in pre-order: a folder comes
        ''' before its subfolders, and siblings keep the order GetDirectories listed them in.
        ''' AsQueryable only wraps the finished list.
        ''' </summary>
        Public Function QueryDirectories(predicate As Func(Of IDirectory, Boolean)) As IQueryable(Of IDirectory) Implements IDirectory.QueryDirectories
            Dim result = New List(Of LocalDirectory)
            QueryDirectories(result, predicate)
            Return result.AsQueryable()
        End Function

        ''' <summary>
        ''' Appends to the caller's list. A folder that fails the predicate is still descended into,
        ''' so matches below it are found.
        ''' </summary>
        Public Sub QueryDirectories(ByVal result As List(Of LocalDirectory), predicate As Func(Of IDirectory, Boolean))
            If predicate(Me) Then
                result.Add(Me)
            End If
            For Each subdirectory In Subdirectories
                subdirectory.QueryDirectories(result, predicate)
            Next
        End Sub

        ''' <summary>
        ''' Same search, limited to depth further levels counted from this node rather than from the
        ''' root: 0 tests only this node, and 2 tests it, its children and its grandchildren. Levels
        ''' that were never loaded cannot be reached.
        ''' </summary>
        Public Function QueryDirectories(predicate As Func(Of IDirectory, Boolean), depth As Integer) As IQueryable(Of IDirectory) Implements IDirectory.QueryDirectories
            Dim result As New List(Of LocalDirectory)
            QueryDirectories(result, predicate, depth)
            Return result.AsQueryable()
        End Function

        ''' <summary>
        ''' A depth of 0 or less stops the descent after this node has been tested.
        ''' </summary>
        Public Sub QueryDirectories(ByVal result As List(Of LocalDirectory), predicate As Func(Of IDirectory, Boolean), depth As Integer)
            If predicate(Me) Then
                result.Add(Me)
            End If
            If (depth > 0) Then
                For Each subdirectory As LocalDirectory In Subdirectories
                    subdirectory.QueryDirectories(result, predicate, depth - 1)
                Next
            End If
        End Sub

    End Class

    Public Class LocalFile : Implements IFile
        Private _found As Boolean
        Private _Id As Guid

        ''' <summary>
        ''' Takes the text after the last dot, so 'report.final.pdf' gives 'pdf'; a name without a
        ''' dot is returned whole, and a trailing dot gives an empty string.
        ''' </summary>
        Public Shared Function GetExtension(filename As String) As String
            Dim parts As String() = filename.Split(New Char() {"."C})
            Return If(parts Is Nothing, Nothing, parts.LastOrDefault)
        End Function

        Public Property Name As String Implements IFile.Name
        Public Property Filename As String Implements IFile.Filename
        Public Property Extension As String Implements IFile.Extension

        ''' <summary>
        ''' Binärdaten der Datei
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Data As Byte() Implements IFile.Data

        ''' <summary>
        ''' Path is only set when Directory is used
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Path As String

        'Provides Path Value for File search
        Public ReadOnly Property PathRepresentationValue As String Implements IFile.PathRepresentationValue
            Get
                Return Me.Path
            End Get
        End Property

        ''' <summary>
        ''' Each call generates a new Id. Found is computed once here from Path and is not refreshed
        ''' if the file later appears or disappears.
        ''' </summary>
        Public Sub New(name As String, fullname As String, extension As String, path As String, data As Byte())
            Me.Name = name
            Me.Data = data
            Me.Filename = fullname
            Me.Extension = extension
            Me.Path = path
            _Id = Guid.NewGuid
            _found = System.IO.File.Exists(_Path)
        End Sub

        ''' <summary>
        ''' Copies the values through the main constructor, so the copy gets its own Id and a fresh
        ''' Found check but shares the same Data array.
        ''' </summary>
        Public Sub New(ByVal [file] As LocalFile)
            Me.New([file].Name, [file].Filename, [file].Extension, [file].Path, [file].Data)
        End Sub

        ''' <summary>
        ''' Leaves every property unset, generates no Id, and Found stays False.
        ''' </summary>
        Public Sub New()
        End Sub

        Public ReadOnly Property Found As Boolean
            Get
                Return _found
            End Get
        End Property

        Public ReadOnly Property Id As System.Guid Implements IFile.Id
            Get
                Return _Id
            End Get
        End Property
    End Class

    Public Class LocalBasefolderFile : Inherits LocalFile
        Public Shared Function Create(ByVal [file] As LocalFile, ByVal basefolder As BaseFolder) As LocalBasefolderFile
            Return New LocalBasefolderFile([file], basefolder)
        End Function
        ''' <summary>
        ''' The file is copied first, which gives a new Id, and then base folder data is applied;
        ''' basefolder must not be Nothing here, unlike DocumentBase.SetBasefolderData, which
        ''' ignores it.
        ''' </summary>
        Public Sub New(ByVal [file] As LocalFile, ByVal basefolder As BaseFolder)
            MyBase.New([file])
            SetBasefolderData(basefolder)
        End Sub
        Public Sub New()
        End Sub


#Region "Basefolder data"
        Public Property BasefolderUID As Guid?
        Public Property BasefolderName As String
        Public Property BasefolderStoreType As HumanResourcesEnums.BasefolderStoreType
        ''' <summary>
        ''' Filled from the base folder's client LocalPath, not from its DefaultPath.
        ''' </summary>
        Public Property BasefolderPath As String ' = LOKALERPFAD / STAMMPFAD

        Private ReadOnly Property BasefolderSet As Boolean
            Get
                Return BasefolderUID.HasValue AndAlso Not String.IsNullOrWhiteSpace(BasefolderPath)
            End Get
        End Property

        Public Overloads Sub SetBasefolderData(ByVal basefolder As BaseFolder)
            With basefolder
                BasefolderUID = .BaseFolderUID
                BasefolderName = .Name
                BasefolderStoreType = .StoreType
                BasefolderPath = .LocalPath
            End With
        End Sub

#End Region
    End Class

    ''' <summary>
    ''' Unlike LocalFile, Id is a settable property and is never generated here, and whether the
    ''' document can be read is decided by a callback supplied from outside.
    ''' </summary>
    Public Class DocumentBase : Implements IFile, IDisposable
        ''' <summary>
        ''' die ID des Files
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Id As Guid Implements IFile.Id
        Public Property LinkType As AnhangLinkTypen
        ''' <summary>
        ''' ID der Verknüpften Entität
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property LinkUID As Guid


#Region "Basefolder data"

        Public Property BasefolderUID As Guid?
        Public Property BasefolderName As String
        Public Property BasefolderStoreType As HumanResourcesEnums.BasefolderStoreType
        Public Property BasefolderPath As String ' = LOKALERPFAD / STAMMPFAD

        ''' <summary>
        ''' Base folder data counts as present only when both the UID and a non-blank path are set;
        ''' CanReadDocument depends on it.
        ''' </summary>
        Private ReadOnly Property BasefolderSet As Boolean
            Get
                Return BasefolderUID.HasValue AndAlso Not String.IsNullOrWhiteSpace(BasefolderPath)
            End Get
        End Property

#End Region


        ''' <summary>
        ''' Unterordner im Basefolder
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Subfolder As String
        ReadOnly Property SubfolderSet As Boolean
            Get
                Return Not String.IsNullOrWhiteSpace(Subfolder)
            End Get
        End Property

        Public Property Filename As String Implements IFile.Filename

        Private ReadOnly Property FilenameSet As Boolean
            Get
                Return Not String.IsNullOrWhiteSpace(Filename)
            End Get
        End Property
        ''' <summary>
        ''' Validates only Filename, not Subfolder; for example 'a/b.txt' fails because '/' is an
        ''' invalid file name character.
        ''' </summary>
        Public ReadOnly Property FilenameValid As Boolean
            Get
                Return FilenameSet AndAlso IsFilenameValid(Filename)
            End Get
        End Property
        ''' <summary>
        ''' Throws on Nothing, which is why FilenameValid tests FilenameSet before calling it.
        ''' </summary>
        Public Function IsFilenameValid(ByVal filename As String) As Boolean
            Return filename.IndexOfAny(Path.GetInvalidFileNameChars) = -1
        End Function

        Public Property Extension As String Implements IFile.Extension

        ''' <summary>
        ''' Does not require base folder data, and an empty byte array still counts as data.
        ''' </summary>
        Public ReadOnly Property CanStoreDocument As Boolean
            Get
                Return FilenameValid AndAlso Data IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Returns False until SetRequiredData has supplied a callback; the callback is invoked
        ''' anew on every read of this property.
        ''' </summary>
        Public ReadOnly Property CanReadDocument As Boolean
            Get
                If BasefolderSet AndAlso FilenameSet AndAlso FilenameValid Then
                    Return If(_getExists?.Invoke(Me), False)
                End If
                Return False
            End Get
        End Property
        Public Property Data As Byte() Implements IFile.Data
            Get
                Return _data
            End Get
            Set(value As Byte())
                ' Object.Equals compares arrays by reference, so a different array with the same
                ' bytes is still assigned. Setting Data raises no event and leaves DataLoaded and
                ' Edited unchanged.
                If Not Object.Equals(_data, value) Then
                    _data = value
                End If
            End Set
        End Property
        ''' <summary>
        ''' Plain flags that this class never sets; callers keep them in step with Data.
        ''' </summary>
        Public Property DataLoaded As Boolean
        Public Property Edited As Boolean

#Region "Change Event"

        Public Delegate Sub DocumentChangedEventHandler(sender As Object)

        Public Event DocumentChanged As DocumentChangedEventHandler

        ''' <summary>
        ''' Nothing in this class calls it, so a change is announced only when a caller invokes it.
        ''' </summary>
        Public Sub OnDocumentChanged()
            RaiseEvent DocumentChanged(Me)
        End Sub

#End Region

        ''' <summary>
        ''' Werden verwendet um ein Datei Objekt zu laden
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property PathRepresentationValue As String Implements IFile.PathRepresentationValue
            Get
                ' Set only by SetFileData, copied from the source file's own value.
                Return _pathRepresentationValue
            End Get
        End Property

        Public Property Name As String Implements IFile.Name

        ''' <summary>
        ''' Copies data, names and the path value from any IFile but keeps this document's Id, link
        ''' and base folder data. Nothing is ignored, and the Data array is shared, not copied.
        ''' </summary>
        Public Sub SetFileData(ByVal [file] As IFile)
            If [file] IsNot Nothing Then
                With [file]
                    Data = .Data
                    Name = .Name
                    Filename = .Filename
                    Extension = .Extension
                    _pathRepresentationValue = .PathRepresentationValue
                End With
            End If
        End Sub
        ''' <summary>
        ''' Both parts are needed before CanReadDocument can be True. A Nothing base folder leaves
        ''' earlier base folder data in place, while the callback is still replaced.
        ''' </summary>
        Public Sub SetRequiredData(ByVal basefolder As BaseFolder, ByVal getExists As Func(Of DocumentBase, Boolean))
            SetBasefolderData(basefolder)
            _getExists = getExists
        End Sub
        Private _getExists As Func(Of DocumentBase, Boolean)

        ''' <summary>
        ''' A Nothing base folder is ignored, and the earlier values are kept.
        ''' </summary>
        Public Sub SetBasefolderData(ByVal basefolder As BaseFolder)
            If basefolder IsNot Nothing Then
                With basefolder
                    BasefolderName = .Name
                    BasefolderPath = .LocalPath
                    BasefolderUID = .BaseFolderUID
                    BasefolderStoreType = .StoreType
                End With
            End If
        End Sub

        ''' <summary>
        ''' Not assigned anywhere in this class.
        ''' </summary>
        Public Property OriginFile As IFile

        Private _data As Byte()
        Private _pathRepresentationValue As String

        Private disposedValue As Boolean ' To detect redundant calls

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            ' Repeated calls do nothing after the first.
            If Not Me.disposedValue Then
                If disposing Then
                    ' Clears the event's hidden backing field, dropping every subscriber at once
                    ' so the document no longer holds references to their handlers.
                    DocumentChangedEvent = Nothing
                End If
            End If
            Me.disposedValue = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
        End Sub
    End Class


End Namespace
