' Reads, edits and writes INI-style text by turning it into a list of Section objects, each
' holding Key entries that are either name/value pairs or comment lines. Text comes in through the
' Contents setter, which LoadFile feeds from disk, and goes out through the Contents getter, which
' SaveFile writes; the find, set, delete and rename methods work on the in-memory Sections list in
' between. Editing methods set Status to Changes, and a completed load or save sets it back to
' NoChanges, raising StatusChanged only when the value really differs. The Shared overloads that
' take a file name load a fresh instance, apply one operation and save it, except GetValue, which
' never saves. Special-folder paths can be swapped for placeholder tokens when writing and
' expanded back when reading.
Option Explicit On
Option Strict On

Namespace Lorvator.IO
Public Class IniFile

    ''' <summary>
    ''' Changes is the first member and so the default value of an uninitialised Status field, which
    ''' matters for the parameterless constructor.
    ''' </summary>
    Public Enum EStatus
        Changes
        NoChanges
    End Enum

    ''' <summary>
    ''' Only the previous status is passed; a handler reads the new one from the Status property.
    ''' </summary>
    Public Delegate Sub StatusChangedDelegate(ByVal OldStatus As EStatus)

    ''' <summary>
    ''' These four markers are public and can be changed at any time; both the Contents setter and
    ''' getter read them, so changing them between a load and a save changes how the file is
    ''' written.
    ''' </summary>
    Public SectionOpenChar As Char = "["c
    Public SectionCloseChar As Char = "]"c
    Public NameValueDelimChar As Char = "="c
    Public CommentChar As Char = ";"c

#Region "Structure"
    ''' <summary>
    ''' True until a file has been loaded or saved, and set back to True by ResetFilename.
    ''' </summary>
    Private _IsNew As Boolean
    Public ReadOnly Property IsNew As Boolean
        Get
            Return _IsNew
        End Get
    End Property

    Private _FileInfo As System.IO.FileInfo
    Public ReadOnly Property FileInfo As System.IO.FileInfo
        Get
            Return _FileInfo
        End Get
    End Property

    ''' <summary>
    ''' The getter serialises Sections in list order: a section with a Name Nothing gets no header
    ''' line, so it only round-trips cleanly when it is first in the list.
    ''' </summary>
    Public Property Contents As String
        Get
            Dim s As New System.Text.StringBuilder()
            For Each section As Lorvator.IO.Section In Me.Sections

                If ((section.Name) IsNot Nothing) Then s.AppendLine(String.Format("{0}{1}{2}", Me.SectionOpenChar, section.Name, Me.SectionCloseChar))

                For Each key As Lorvator.IO.Key In section.Keys
                    If key.IsComment Then
                        s.AppendLine(String.Format("{0}{1}", Me.CommentChar, key.Value))

                    ElseIf String.IsNullOrEmpty(key.Value) And key.SuppressEmptyValue Then
                        s.AppendLine(key.Name)

                    Else
                        s.AppendLine(String.Format("{0}{1}{2}", key.Name, Me.NameValueDelimChar, key.Value))

                    End If
                Next

                ' A blank line follows every section, including the last one and the nameless one.
                s.AppendLine()

            Next

            Return s.ToString()
        End Get
        Set(ByVal Value As String)
            ' Assigning replaces everything and always marks the file as changed, even for empty
            ' input; LoadFile resets Status to NoChanges afterwards.
            Me.Sections.Clear()
            Me.Status = EStatus.Changes
            If String.IsNullOrEmpty(Value) Then Return

            Using sr As New System.IO.StringReader(Value)
                ' Value is not empty here, so the first ReadLine returns a line and never Nothing.
                Dim s As String = sr.ReadLine().Trim()
                Dim t As String = s.Trim()
                Dim CurrentSection As Section = Nothing
                Do
                    ' Each line is trimmed before it is classified, so indentation is ignored and
                    ' whitespace-only lines are skipped.
                    t = s.Trim()
                    If t.Length > 0 Then
                        Select Case t.Substring(0, 1)
                            ' The section name is the text between the opening char and the first
                            ' closing char, so "[Main] x" gives "Main"; without a closing char
                            ' everything after the opening char is taken.
                            Case Me.SectionOpenChar
                                'is a section
                                If t.Contains(CStr(Me.SectionCloseChar)) Then
                                    'has closing char  
                                    CurrentSection = New Section(t.Substring(1, t.IndexOf(Me.SectionCloseChar) - 1))
                                Else
                                    'no closing char
                                    CurrentSection = New Section(t.Substring(1, t.Length - 1))
                                End If
                                ' A repeated header adds a second Section with the same name;
                                ' FindSection will only ever return the first one.
                                Me.Sections.Add(CurrentSection)

                            ' Comment lines become Key objects with IsComment set and Name
                            ' Nothing, holding the text after the comment char; they keep their
                            ' place among the keys so the getter writes them back in order.
                            Case Me.CommentChar
                                'is a comment
                                If CurrentSection Is Nothing Then
                                    ' A comment before any header goes into a nameless section
                                    ' created here.
                                    CurrentSection = New Lorvator.IO.Section()
                                    Me.Sections.Add(CurrentSection)
                                End If
                                CurrentSection.Keys.Add(New Lorvator.IO.Key(t.Substring(1)))

                            Case Else
                                'is a value

                                Dim kn, kv As String
                                If t.Contains(CStr(Me.NameValueDelimChar)) Then
                                    ' The split is at the first delimiter only: "a=b=c" gives name
                                    ' "a" and value "b=c". The parts are not trimmed, so "a = b"
                                    ' gives name "a " and value " b".
                                    kn = t.Substring(0, t.IndexOf(Me.NameValueDelimChar))
                                    kv = t.Substring(kn.Length + 1)
                                Else
                                    kn = t
                                    ' A line without a delimiter becomes a key with a Nothing
                                    ' value; it is written back as "name=" unless
                                    ' SuppressEmptyValue is later set.
                                    kv = Nothing
                                End If

                                If CurrentSection Is Nothing Then
                                    ' Keys before the first header go into a nameless section,
                                    ' which is first in the list because it is created before any
                                    ' other.
                                    CurrentSection = New Section(Nothing)
                                    Me.Sections.Add(CurrentSection)
                                End If

                                CurrentSection.Keys.Add(New Lorvator.IO.Key(kn, kv))

                        End Select
                    End If

                    s = sr.ReadLine()
                Loop Until s Is Nothing
                sr.Close()

            End Using
        End Set
    End Property

    ''' <summary>
    ''' Only the file link and IsNew change; Sections and Status are kept, so the next parameterless
    ''' SaveFile or LoadFile throws until a file is given again.
    ''' </summary>
    Public Sub ResetFilename()
        Me._FileInfo = Nothing
        Me._IsNew = True
    End Sub
    Public Sub LoadFile()
        If Me.FileInfo Is Nothing Then Throw New FileNotSpecifiedException()
        LoadFile(Me.FileInfo)
    End Sub
    ''' <summary>
    ''' An empty or Nothing file name falls back to the current FileInfo, and so throws
    ''' FileNotSpecifiedException when there is none.
    ''' </summary>
    Public Sub LoadFile(ByVal FileName As String)
        If String.IsNullOrEmpty(FileName) Then
            LoadFile()
        Else
            LoadFile(New System.IO.FileInfo(FileName))
        End If
    End Sub
    Public Sub LoadFile(ByVal fileInfo As System.IO.FileInfo)
        If fileInfo Is Nothing Then
            LoadFile()
        Else

            ' A missing folder is created and a missing file is first written from the current
            ' Contents, so loading a nonexistent path never fails for that reason; from the
            ' constructors Sections is still empty, so an empty file is created.
            If Not fileInfo.Directory.Exists Then System.IO.Directory.CreateDirectory(fileInfo.Directory.FullName)
            If Not fileInfo.Exists Then SaveFile(fileInfo)

            Me._FileInfo = fileInfo

            Dim FileContents As String
            ' The True argument lets the reader detect the encoding from a byte order mark.
            Using sr As New System.IO.StreamReader(fileInfo.FullName, True)
                FileContents = sr.ReadToEnd()
                sr.Close()
            End Using

            ' The setter marks Changes; the two lines below then record that the in-memory state
            ' matches the file.
            Me.Contents = FileContents
            Me._IsNew = False
            Me.Status = EStatus.NoChanges

        End If
    End Sub
    ''' <summary>
    ''' Saving with no stored FileInfo throws; the overloads below fall back to this one when given
    ''' Nothing or an empty name.
    ''' </summary>
    Public Sub SaveFile()
        If Me.FileInfo Is Nothing Then Throw New FileNotSpecifiedException()
        SaveFile(Me.FileInfo)
        Me.Status = EStatus.NoChanges
    End Sub
    Public Sub SaveFile(ByVal FileName As String)
        If String.IsNullOrEmpty(FileName) Then
            SaveFile()
        Else
            SaveFile(New System.IO.FileInfo(FileName))
        End If
        Me.Status = EStatus.NoChanges
    End Sub
    Public Sub SaveFile(ByVal fileInfo As System.IO.FileInfo)
        If fileInfo Is Nothing Then
            SaveFile()
        Else

            ' The target becomes the stored file, so a later parameterless SaveFile or LoadFile
            ' uses it.
            Me._FileInfo = fileInfo
            If Not fileInfo.Directory.Exists Then System.IO.Directory.CreateDirectory(fileInfo.Directory.FullName)

            ' CreateText overwrites any existing file and writes UTF-8 text.
            Using sw As System.IO.StreamWriter = fileInfo.CreateText()
                sw.Write(Me.Contents)
                sw.Flush()
                sw.Close()
                Me.Status = EStatus.NoChanges
                Me._IsNew = False
            End Using
        End If
    End Sub

    ''' <summary>
    ''' The list is exposed directly; callers that add or remove sections through it do not change
    ''' Status.
    ''' </summary>
    Private _Sections As New List(Of Section)
    Public ReadOnly Property Sections() As List(Of Section)
        Get
            Return Me._Sections
        End Get
    End Property

    Public Function FindSection(ByVal SectionName As String) As Section
        Return FindSection(SectionName, True)
    End Function
    ''' <summary>
    ''' Names are compared case-insensitively via ToLower, and a Nothing name matches only the
    ''' nameless section. The first match in list order wins. When nothing matches, ThrowException
    ''' decides between a SectionNotFoundException and Nothing.
    ''' </summary>
    Public Function FindSection(ByVal SectionName As String, ByVal ThrowException As Boolean) As Section
        For Each si As Section In Me.Sections
            If si.Name Is Nothing Then
                If SectionName Is Nothing Then Return si
            ElseIf SectionName IsNot Nothing AndAlso si.Name.ToLower() = SectionName.ToLower Then
                Return si
            End If
        Next
        If ThrowException Then Throw New SectionNotFoundException(SectionName)
        Return Nothing
    End Function

    ''' <summary>
    ''' Both the section lookup and the key lookup throw when nothing is found.
    ''' </summary>
    Public Function FindKey(ByVal SectionName As String, ByVal KeyName As String) As Key
        Dim si As Section = Me.FindSection(SectionName)
        If si IsNot Nothing Then Return si.FindKey(KeyName)
        Return Nothing
    End Function
    Public Function FindKey(ByVal SectionName As String, ByVal KeyName As String, ByVal throwException As Boolean) As Key
        Dim si As Section = Me.FindSection(SectionName, throwException)
        If si IsNot Nothing Then Return si.FindKey(KeyName, throwException)
        Return Nothing
    End Function

    ''' <summary>
    ''' Insertion sort by the length of each pair's Key (the directory path), ascending, with equal
    ''' lengths kept in input order: path lengths 10, 5, 7 come out as 5, 7, 10. The input list is
    ''' emptied as it is consumed. Descending builds a reversed copy of the ascending result.
    ''' </summary>
    Private Shared Function SortList(ByVal List As List(Of KeyValuePair(Of String, String)), ByVal Descending As Boolean) As List(Of KeyValuePair(Of String, String))

        Dim lst As New List(Of KeyValuePair(Of String, String))

        Do Until List.Count = 0
            Dim kvp As KeyValuePair(Of String, String) = List(0)
            Dim Found As Boolean = False

            For Each kvp2 As KeyValuePair(Of String, String) In lst
                If kvp2.Key.Length > kvp.Key.Length Then
                    lst.Insert(lst.IndexOf(kvp2), kvp)
                    Found = True
                    Exit For
                End If
            Next

            If Not Found Then lst.Add(kvp)
            List.Remove(kvp)

        Loop

        If Descending Then

            Dim lst2 As New List(Of KeyValuePair(Of String, String))
            For Each kvp As KeyValuePair(Of String, String) In lst
                lst2.Insert(0, kvp)
            Next
            lst = lst2

        End If

        Return lst

    End Function
    ''' <summary>
    ''' Replaces placeholder tokens such as "%Temp%" with the real folder paths; a Nothing input is
    ''' returned as is.
    ''' </summary>
    Public Shared Function ExpandSpecialDirectories(ByVal Key As String) As String
        If Key Is Nothing Then
            Return Key
        Else
            Dim lst As New List(Of KeyValuePair(Of String, String))
            ' Each folder lookup has its own Try, so a folder that cannot be resolved is left out
            ' and its token stays unexpanded.
            Try
                lst.Add(New KeyValuePair(Of String, String)(FileIO.SpecialDirectories.AllUsersApplicationData, "%AllUsersApplicationData%"))
            Catch
            End Try
            Try
                lst.Add(New KeyValuePair(Of String, String)(FileIO.SpecialDirectories.CurrentUserApplicationData, "%CurrentUserApplicationData%"))
            Catch
            End Try
            Try
                lst.Add(New KeyValuePair(Of String, String)(FileIO.SpecialDirectories.Desktop, "%Desktop%"))
            Catch
            End Try
            Try
                lst.Add(New KeyValuePair(Of String, String)(FileIO.SpecialDirectories.MyDocuments, "%MyDocuments%"))
            Catch
            End Try
            Try
                lst.Add(New KeyValuePair(Of String, String)(FileIO.SpecialDirectories.MyMusic, "%MyMusic%"))
            Catch
            End Try
            Try
                lst.Add(New KeyValuePair(Of String, String)(FileIO.SpecialDirectories.MyPictures, "%MyPictures%"))
            Catch
            End Try
            Try
                lst.Add(New KeyValuePair(Of String, String)(FileIO.SpecialDirectories.ProgramFiles, "%ProgramFiles%"))
            Catch
            End Try
            Try
                lst.Add(New KeyValuePair(Of String, String)(FileIO.SpecialDirectories.Programs, "%Programs%"))
            Catch
            End Try
            Try
                lst.Add(New KeyValuePair(Of String, String)(FileIO.SpecialDirectories.Temp, "%Temp%"))
            Catch
            End Try
            Try
                lst.Add(New KeyValuePair(Of String, String)(SpecialFolders.CommonFolders.CommonDocumentsPath(), "%CommonDocuments%"))
            Catch

            End Try

            lst = IniFile.SortList(lst, False)

            ' If a replacement throws, the loop stops and the string is returned with only the
            ' earlier replacements applied.
            Try
                For Each kvp As KeyValuePair(Of String, String) In lst
                    Key = Key.Replace(kvp.Value, kvp.Key)
                Next
            Catch

            End Try
            Return Key
        End If

    End Function
    ''' <summary>
    ''' The inverse of ExpandSpecialDirectories: real folder paths in the text become placeholder
    ''' tokens. Key must not be Nothing, since Replace is called on it without a check.
    ''' </summary>
    Public Shared Function UnExpandSpecialDirectories(ByVal Key As String) As String
        Dim lst As New List(Of KeyValuePair(Of String, String))
        Try
            lst.Add(New KeyValuePair(Of String, String)(FileIO.SpecialDirectories.AllUsersApplicationData, "%AllUsersApplicationData%"))
        Catch
        End Try
        Try
            lst.Add(New KeyValuePair(Of String, String)(FileIO.SpecialDirectories.CurrentUserApplicationData, "%CurrentUserApplicationData%"))
        Catch
        End Try
        Try
            lst.Add(New KeyValuePair(Of String, String)(FileIO.SpecialDirectories.Desktop, "%Desktop%"))
        Catch
        End Try
        Try
            lst.Add(New KeyValuePair(Of String, String)(FileIO.SpecialDirectories.MyDocuments, "%MyDocuments%"))
        Catch
        End Try
        Try
            lst.Add(New KeyValuePair(Of String, String)(FileIO.SpecialDirectories.MyMusic, "%MyMusic%"))
        Catch
        End Try
        Try
            lst.Add(New KeyValuePair(Of String, String)(FileIO.SpecialDirectories.MyPictures, "%MyPictures%"))
        Catch
        End Try
        Try
            lst.Add(New KeyValuePair(Of String, String)(FileIO.SpecialDirectories.ProgramFiles, "%ProgramFiles%"))
        Catch
        End Try
        Try
            lst.Add(New KeyValuePair(Of String, String)(FileIO.SpecialDirectories.Programs, "%Programs%"))
        Catch
        End Try
        Try
            lst.Add(New KeyValuePair(Of String, String)(FileIO.SpecialDirectories.Temp, "%Temp%"))
        Catch
        End Try
        Try
            lst.Add(New KeyValuePair(Of String, String)(SpecialFolders.CommonFolders.CommonDocumentsPath(), "%CommonDocuments%"))
        Catch

        End Try

        ' Longest paths are replaced first so a folder nested inside another wins: with "C:\A\B"
        ' and "C:\A", replacing "C:\A" first would turn "C:\A\B\f" into "%X%\B\f" and the longer
        ' path would no longer match.
        lst = IniFile.SortList(lst, True)

        For Each kvp As KeyValuePair(Of String, String) In lst
            Key = Key.Replace(kvp.Key, kvp.Value)
        Next

        Return Key
    End Function

    ''' <summary>
    ''' Returns Nothing for a missing section or key instead of throwing.
    ''' </summary>
    Public Function GetValue(ByVal sectionName As String, ByVal keyName As String) As String
        Return Me.GetValue(sectionName, keyName, False, Nothing)
    End Function
    Public Function GetValue(ByVal SectionName As String, ByVal KeyName As String, ByVal ExpandSpecialDirectories As Boolean) As String
        Dim Value As String = Me.GetValue(SectionName, KeyName, False, Nothing)
        If ExpandSpecialDirectories Then Value = IniFile.ExpandSpecialDirectories(Value)
        Return Value
    End Function
    Public Function GetValue(ByVal SectionName As String, ByVal KeyName As String, ByVal ExpandSpecialDirectories As Boolean, ByVal CreateKey As Boolean, ByVal [Default] As String) As String
        Dim Value As String = Me.GetValue(SectionName, KeyName, CreateKey, [Default])
        If ExpandSpecialDirectories Then Value = IniFile.ExpandSpecialDirectories(Value)
        Return Value
    End Function
    ''' <summary>
    ''' Lookup exceptions are swallowed, so a missing entry yields Nothing. [Default] is only used
    ''' when CreateKey is True: the key is then created with that value through SetValue, which
    ''' marks the file changed but does not save it.
    ''' </summary>
    Public Function GetValue(ByVal SectionName As String, ByVal KeyName As String, ByVal CreateKey As Boolean, ByVal [Default] As String) As String
        Dim Key As Key = Nothing
        Try
            Key = Me.FindKey(SectionName, KeyName, Not CreateKey)
        Catch
        End Try
        If Key Is Nothing Then
            If CreateKey Then
                Me.SetValue(SectionName, KeyName, [Default], False)
                Key = Me.FindKey(SectionName, KeyName)
            End If
        End If
        If Key Is Nothing Then
            Return Nothing
        Else
            Return Key.Value
        End If
    End Function
    ''' <summary>
    ''' Loads the file through the constructor, which creates it if missing. A key created here is
    ''' not saved, so it is lost with the temporary instance.
    ''' </summary>
    Public Shared Function GetValue(ByVal sectionName As String, ByVal keyName As String, ByVal fileName As String, ByVal createKey As Boolean, ByVal [default] As String) As String
        Return (New IniFile(fileName)).GetValue(sectionName, keyName, createKey, [default])
    End Function
    ''' <summary>
    ''' Reads from the given file through the Shared overload; this instance's own sections are not
    ''' consulted.
    ''' </summary>
    Public Function GetValue(ByVal sectionName As String, ByVal keyName As String, ByVal fileName As String, ByVal expandSpecialDirectories As Boolean, ByVal createKey As Boolean, ByVal [default] As String) As String
        Dim value As String = GetValue(sectionName, keyName, fileName, createKey, [default])
        If expandSpecialDirectories Then value = IniFile.ExpandSpecialDirectories(value)
        Return value
    End Function

    ''' <summary>
    ''' With ExpandSpecialDirectories set, known folder paths in Value are stored as placeholder
    ''' tokens so GetValue with expansion can restore them.
    ''' </summary>
    Public Sub SetValue(ByVal SectionName As String, ByVal KeyName As String, ByVal Value As String, ByVal SuppressEmptyValue As Boolean, ByVal ExpandSpecialDirectories As Boolean)
        If ExpandSpecialDirectories Then Value = IniFile.UnExpandSpecialDirectories(Value)
        Me.SetValue(SectionName, KeyName, Value, SuppressEmptyValue)
    End Sub
    Public Sub SetValue(ByVal SectionName As String, ByVal KeyName As String, ByVal Value As String, ByVal SuppressEmptyValue As Boolean)
        ' An empty or Nothing key name is rejected with a KeyNotFoundException carrying no name.
        If String.IsNullOrEmpty(KeyName) Then Throw New KeyNotFoundException(Nothing)
        Dim SectionObj As Section = Me.FindSection(SectionName, False)

        ' A missing section is appended after all existing ones. A missing nameless section is
        ' put first instead.
        If SectionObj Is Nothing Then
            SectionObj = New Section(SectionName)
            If SectionName Is Nothing Then Me.Sections.Insert(0, SectionObj) Else Me.Sections.Add(SectionObj)
        End If

        ' An existing key is matched case-insensitively and keeps its stored spelling; only a new
        ' key takes KeyName as given. Comment entries have no name and are never matched.
        Dim KeyObj As Key = SectionObj.FindKey(KeyName, False)
        If KeyObj Is Nothing Then
            KeyObj = New Key() With {.Name = KeyName}
            SectionObj.Keys.Add(KeyObj)
        End If
        KeyObj.Value = Value
        KeyObj.SuppressEmptyValue = SuppressEmptyValue
        Me.Status = EStatus.Changes
    End Sub
    ''' <summary>
    ''' Loads the file, changes one value and saves straight away.
    ''' </summary>
    Public Shared Sub SetValue(ByVal sectionName As String, ByVal keyName As String, ByVal value As String, ByVal suppressEmptyValue As Boolean, ByVal fileName As String)
        Dim f As New IniFile(fileName)
        f.SetValue(sectionName, keyName, value, suppressEmptyValue)
        f.SaveFile()
    End Sub
    ''' <summary>
    ''' Writes to the given file through the Shared overload; this instance's own sections are not
    ''' changed.
    ''' </summary>
    Public Sub SetValue(ByVal sectionName As String, ByVal keyName As String, ByVal value As String, ByVal suppressEmptyValue As Boolean, ByVal fileName As String, ByVal expandSpecialDirectories As Boolean)
        If expandSpecialDirectories Then value = IniFile.UnExpandSpecialDirectories(value)
        SetValue(sectionName, keyName, value, suppressEmptyValue, fileName)
    End Sub

    ''' <summary>
    ''' Throws SectionNotFoundException when the section is missing.
    ''' </summary>
    Public Sub DeleteSection(ByVal sectionName As String)
        Dim SectionObj As Section = Me.FindSection(sectionName)
        If SectionObj IsNot Nothing Then
            Me.Sections.Remove(SectionObj)
            Me.Status = EStatus.Changes
        End If
    End Sub
    Public Sub DeleteSection(ByVal sectionName As String, ByVal throwException As Boolean)
        Dim SectionObj As Section = Me.FindSection(sectionName, throwException)
        If SectionObj IsNot Nothing Then
            Me.Sections.Remove(SectionObj)
            Me.Status = EStatus.Changes
        End If
    End Sub
    Public Shared Sub DeleteSection(ByVal sectionName As String, ByVal fileName As String)
        Dim f As New IniFile(fileName)
        f.DeleteSection(sectionName)
        f.SaveFile()
    End Sub

    ''' <summary>
    ''' Deletes only the first key whose name matches case-insensitively.
    ''' </summary>
    Public Sub DeleteKey(ByVal sectionName As String, ByVal keyName As String, ByVal throwException As Boolean)
        Dim SectionObj As Section = Me.FindSection(sectionName, throwException)
        If SectionObj IsNot Nothing Then
            Dim KeyObj As Key = SectionObj.FindKey(keyName, throwException)
            If KeyObj IsNot Nothing Then
                SectionObj.Keys.Remove(KeyObj)
                Me.Status = EStatus.Changes
            End If
        End If
    End Sub
    Public Sub DeleteKey(ByVal SectionName As String, ByVal KeyName As String)
        Me.DeleteKey(SectionName, KeyName, True)
    End Sub
    Public Shared Sub DeleteKey(ByVal sectionName As String, ByVal keyName As String, ByVal fileName As String)
        Dim f As New IniFile(fileName)
        f.DeleteKey(sectionName, keyName)
        f.SaveFile()
    End Sub

    ''' <summary>
    ''' Renaming to Nothing makes the section the nameless one, which must stay first to round-trip.
    ''' If a different nameless section already leads the list, the keys are appended to it and this
    ''' section is dropped; otherwise the section is moved to the front and its name cleared.
    ''' </summary>
    Public Sub RenameSection(ByVal sectionName As String, ByVal newName As String)
        Dim SectionObj As Section = Me.FindSection(sectionName)
        If SectionObj IsNot Nothing Then
            If newName Is Nothing Then
                ' Sections(0) exists here because FindSection has just found an entry in the list.
                If Sections(0).Name Is Nothing AndAlso Sections(0) IsNot SectionObj Then
                    Sections(0).Keys.AddRange(SectionObj.Keys)
                    Me.Sections.Remove(SectionObj)
                    Me.Status = EStatus.Changes
                Else
                    Me.Sections.Remove(SectionObj)
                    Me.Sections.Insert(0, SectionObj)
                    Me.Status = EStatus.Changes
                    SectionObj.Name = Nothing
                End If
            Else
                ' No check against existing names, so a rename can leave two sections that
                ' FindSection treats as one.
                SectionObj.Name = newName
                Me.Status = EStatus.Changes
            End If
        End If
    End Sub
    Public Shared Sub RenameSection(ByVal sectionName As String, ByVal newName As String, ByVal fileName As String)
        Dim f As New IniFile(fileName)
        f.RenameSection(sectionName, newName)
        f.SaveFile()
    End Sub

    Public Sub RenameKey(ByVal sectionName As String, ByVal keyName As String, ByVal newName As String)
        ' Throws when the section or key is missing; the new name is not checked against other
        ' keys.
        Dim Key As Key = Me.FindKey(sectionName, keyName)
        If Key IsNot Nothing Then
            Key.Name = newName
            Me.Status = EStatus.Changes
        End If
    End Sub
    Public Shared Sub RenameKey(ByVal sectionName As String, ByVal keyName As String, ByVal newName As String, ByVal fileName As String)
        Dim f As New IniFile(fileName)
        f.RenameKey(sectionName, keyName, newName)
        f.SaveFile()
    End Sub
#End Region


#Region "Eigenschaften"

    Private _Status As EStatus
    Public Property Status As EStatus
        Get
            Return Me._Status
        End Get
        Private Set(ByVal value As EStatus)
            ' The event fires only on an actual change, so repeated edits raise it once until the
            ' next load or save.
            Dim OldStatus As EStatus = Me._Status
            Me._Status = value
            If OldStatus <> Me._Status Then
                RaiseEvent StatusChanged(OldStatus)
            End If
        End Set
    End Property

#End Region

#Region "Konstruktoren & Destruktoren"
    ''' <summary>
    ''' Status already defaults to Changes, so this assignment raises no event.
    ''' </summary>
    Public Sub New()
        Me.Status = EStatus.Changes
        Me._IsNew = True
    End Sub
    ''' <summary>
    ''' LoadFile has already set NoChanges; no handler can be attached yet, so no event is observed
    ''' during construction.
    ''' </summary>
    Public Sub New(ByVal fileInfo As System.IO.FileInfo)
        LoadFile(fileInfo)
        Me.Status = EStatus.NoChanges
    End Sub
    Public Sub New(ByVal FileName As String)
        LoadFile(FileName)
        Me.Status = EStatus.NoChanges
    End Sub
#End Region

#Region "Events"
    Public Event StatusChanged As StatusChangedDelegate
#End Region

End Class
Public Class Section
    ''' <summary>
    ''' Holds value entries and comment entries together in file order.
    ''' </summary>
    Public Keys As New List(Of Key)
    Public Name As String
    Public Sub New()
    End Sub
    Public Sub New(ByVal SectionName As String)
        Me.Name = SectionName
    End Sub
    Public Function FindKey(ByVal KeyName As String) As Key
        Return FindKey(KeyName, True)
    End Function
    ''' <summary>
    ''' Matching ignores case and skips comment entries, whose Name is Nothing; the first match is
    ''' returned.
    ''' </summary>
    Public Function FindKey(ByVal KeyName As String, ByVal ThrowException As Boolean) As Key
        For Each ki As Key In Me.Keys
            If ki.Name IsNot Nothing Then
                If ki.Name.ToLower() = KeyName.ToLower Then
                    Return ki
                End If
            End If
        Next
        If ThrowException Then Throw New KeyNotFoundException(KeyName)
        Return Nothing
    End Function
End Class
Public Class Key
    Public Name As String
    Public Value As String
    Public IsComment As Boolean
    Public SuppressEmptyValue As Boolean
    Public Sub New(ByVal keyName As String, ByVal value As String, ByVal suppressEmptyValue As Boolean)
        Me.Name = keyName
        Me.Value = value
        Me.IsComment = False
        Me.SuppressEmptyValue = suppressEmptyValue
    End Sub
    Public Sub New(ByVal keyName As String, ByVal value As String)
        Me.Name = keyName
        Me.Value = value
        Me.IsComment = False
        Me.SuppressEmptyValue = False
    End Sub
    ''' <summary>
    ''' Comment text is kept in Value and Name stays Nothing, which is how FindKey and the Contents
    ''' getter tell comments apart.
    ''' </summary>
    Public Sub New(ByVal Comment As String)
        Me.Value = Comment
        Me.IsComment = True
    End Sub
    Public Sub New()
    End Sub
End Class
Public Class FileNotSpecifiedException
    Inherits Exception
    Public Sub New()
        MyBase.New("A file was not specified for reading or writing. The field 'File' is set to 'Nothing'.")
    End Sub
End Class
''' <summary>
''' Friend, so code outside the assembly can only catch this as a plain Exception.
''' </summary>
Friend Class SectionNotFoundException
    Inherits Exception
    Public Sub New(ByVal SectionName As String)
        MyBase.New(String.Format("The section '{0}' was not found.", SectionName))
    End Sub
End Class
Friend Class KeyNotFoundException
    Inherits Exception
    Public Sub New(ByVal KeyName As String)
        MyBase.New(String.Format("The key '{0}' was not found.", KeyName))
    End Sub
End Class
End Namespace
