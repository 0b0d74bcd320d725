' Holds a named, user-ordered list of sort fields and applies it to a sequence of TaskData as one
' multi-key LINQ ordering. AddField, RemoveField, MoveFieldUp and MoveFieldDown edit the private
' list in place, and the list order sets key priority. GetSorted starts the ordering from the
' first non-Nothing field and refines it with each later field in turn. Four private helpers map
' each SortFields value to a TaskData key: one each for the first ascending key, the first
' descending key, and later ascending and descending keys. A new sortable field needs a case in
' all four helpers to behave the same in every position and direction.
Namespace TaskManagement

    Public Class SmartSort

        ''' <summary>
        ''' These identifying and display properties are carried with the sort definition, but
        ''' nothing in this class reads them; GetSorted depends only on the sort field list.
        ''' </summary>
        Public Property BusinessUID As Guid

        Public Property Color As Integer

        Public Property DepartmentUID As Guid

        Public Property EmploymentUID As Guid

        Public Property Name As String

        Public Property ShortName As String

        Public Property SortId As Integer
        Public Property ViewUID As Guid

        ''' <summary>
        ''' The getter exposes the internal list itself, so edits made later through AddField or the
        ''' move methods show up in a sequence obtained earlier, and enumerating that sequence while
        ''' such an edit happens throws as for any List. Assigning stores a fresh List copy, so
        ''' later changes to the caller's collection do not reach this object. Assigning Nothing
        ''' leaves the list Nothing until AddField recreates it.
        ''' </summary>
        Public Property SortFields As IEnumerable(Of SortField)
            Get
                Return _sortFields
            End Get
            Set(value As IEnumerable(Of SortField))
                ' The reference check makes assigning the getter's own result back a no-op,
                ' instead of copying the list onto a new instance.
                If Not Equals(_sortFields, value) Then
                    _sortFields = If(value Is Nothing, Nothing, value.ToList())
                End If
            End Set
        End Property

        ''' <summary>
        ''' Starts as an empty list rather than Nothing, so AddField, the move methods and GetSorted
        ''' work on a new instance without the setter ever being used.
        ''' </summary>
        Private _sortFields As List(Of SortField) = New List(Of SortField)

        ''' <summary>
        ''' Appends at the end, which makes the new field the lowest-priority key. A Nothing field
        ''' is ignored, and the same field may be added more than once.
        ''' </summary>
        Public Sub AddField(field As SortField)
            If field Is Nothing Then Return

            If _sortFields Is Nothing Then
                _sortFields = New List(Of SortField)
            End If
            _sortFields.Add(field)
        End Sub

        ''' <summary>
        ''' Removes only the first matching entry. A field that is not in the list, or a list that
        ''' is Nothing, leaves everything unchanged without raising an error.
        ''' </summary>
        Public Sub RemoveField(field As SortField)
            If _sortFields Is Nothing Then Return
            _sortFields.Remove(field)
        End Sub

        ''' <summary>
        ''' Swaps the field with its predecessor, raising its priority by one place. For list A, B,
        ''' C and field C, the loop misses at index 1, matches at index 2 and leaves A, C, B. A
        ''' field that is already first, absent from the list, or Nothing changes nothing.
        ''' </summary>
        Public Sub MoveFieldUp(field As SortField)
            ' The first-position check compares by reference, while the loop below matches with
            ' Equals, so this early return applies only to the exact instance at the front.
            If _sortFields Is Nothing OrElse _sortFields.Count = 0 OrElse field Is Nothing OrElse _sortFields(0) Is field Then Return

            ' Starting at 1 means index 0 is never the matched slot, so i - 1 is always a valid
            ' index. The loop stops at the first match from the front, so only that occurrence
            ' moves when a field appears twice.
            For i = 1 To _sortFields.Count - 1
                If Equals(_sortFields(i), field) Then
                    Dim prev As SortField = _sortFields(i - 1)
                    _sortFields(i - 1) = field
                    _sortFields(i) = prev
                    Exit For
                End If
            Next
        End Sub

        ''' <summary>
        ''' Mirror of MoveFieldUp that swaps the field with its successor, lowering its priority by
        ''' one place. For A, B, C and field A, the loop checks index 1, then matches at index 0 and
        ''' leaves B, A, C.
        ''' </summary>
        Public Sub MoveFieldDown(field As SortField)
            ' The last element is excluded by reference here, so a field already at the end
            ' returns before the loop.
            If _sortFields Is Nothing OrElse _sortFields.Count = 0 OrElse field Is Nothing OrElse _sortFields.Last() Is field Then Return

            ' Starting at Count - 2 keeps i + 1 within range. Scanning backwards means that, when
            ' a field appears twice, the occurrence nearest the end is the one moved.
            For i = _sortFields.Count - 2 To 0 Step -1
                If Equals(_sortFields(i), field) Then
                    Dim successor As SortField = _sortFields(i + 1)
                    _sortFields(i + 1) = field
                    _sortFields(i) = successor
                    Exit For
                End If
            Next
        End Sub

        ''' <summary>
        ''' Builds one composite ordering: the first non-Nothing field becomes the primary key, and
        ''' each later field only breaks ties left by the keys before it. With fields Priority
        ''' descending, Nothing, Name ascending, tasks (2, b), (2, a), (1, c) come out as (2, a),
        ''' (2, b), (1, c). The LINQ ordering is deferred, so the tasks are sorted only when the
        ''' result is enumerated. The choice of keys, however, is fixed when this method runs, so
        ''' later edits to the field list do not change a result already returned.
        ''' </summary>
        Public Function GetSorted(tasks As IEnumerable(Of TaskData)) As IEnumerable(Of TaskData)
            ' With no input, no list or no fields, the original sequence is returned as is rather
            ' than a copy. Callers therefore cannot assume the result is a new object or in any
            ' particular order.
            If tasks Is Nothing OrElse _sortFields Is Nothing OrElse _sortFields.Count = 0 Then Return tasks

            ' Holds Nothing until the primary key is applied; every later step extends this same
            ' ordered sequence instead of starting a new one.
            Dim _orderedTasks As IOrderedEnumerable(Of TaskData) = Nothing
            ' Only the first non-Nothing field may start the ordering with OrderBy. Using OrderBy
            ' again for a later field would discard all earlier keys instead of refining them.
            Dim firstIndex As Integer = _sortFields.FindIndex(Function(f) f IsNot Nothing)
            ' FindIndex gives -1 when every entry is Nothing, and that case is treated the same as
            ' an empty list.
            If firstIndex < 0 Then Return tasks
            Dim sortField As SortField = _sortFields(firstIndex)
            ' Order picks which helper builds the primary key. A given field value maps to the
            ' same TaskData property in both helpers, so only the direction differs.
            Select Case sortField.Order
                Case SortOrders.Ascending
                    _orderedTasks = GetTasksSortedAscendingByField(tasks, sortField)
                Case SortOrders.Descending
                    _orderedTasks = GetTasksSortedDescendingByField(tasks, sortField)
            End Select

            ' The loop continues from just after the primary field, so that field is not applied
            ' twice and the Nothing entries before it are not revisited.
            For i As Integer = firstIndex + 1 To _sortFields.Count - 1
                Dim field As SortField = _sortFields(i)
                ' Nothing entries are skipped, and the remaining fields still
                ' apply.
                If field Is Nothing Then Continue For

                Select Case field.Order
                    Case SortOrders.Ascending
                        ' Each call wraps the previous ordering, so list position decides
                        ' precedence: a field nearer the front outranks every field after it.
                        _orderedTasks = GetTasksFurtherSortedAscendingByField(_orderedTasks, field)
                    Case SortOrders.Descending
                        _orderedTasks = GetTasksFurtherSortedDescendingByField(_orderedTasks, field)
                End Select
            Next

            ' LINQ ordering is stable, so tasks that are equal on every key keep their input
            ' order.
            Return _orderedTasks
        End Function

        ''' <summary>
        ''' Maps a SortFields value to the TaskData key used for the primary ascending order.
        ''' Enum-valued keys are converted with CInt, so they order by underlying integer value
        ''' rather than by member name. String keys use the default comparer, which compares by the
        ''' current culture and puts Nothing before any text.
        ''' </summary>
        Private Function GetTasksSortedAscendingByField(tasks As IEnumerable(Of TaskData), field As SortField) As IOrderedEnumerable(Of TaskData)
            Dim retVal As IOrderedEnumerable(Of TaskData) = Nothing

            Select Case field.Field
                ' The Business cases read the TaskFactory properties of TaskData. ContextName and
                ' ContextSortId read the Groupable_TaskContext properties, while ContextShortName
                ' reads ContextShortName directly.
                Case Models.TaskManagement.SortFields.BusinessShortName
                    retVal = tasks.OrderBy(Function(x) x.TaskFactoryShortName)
                Case Models.TaskManagement.SortFields.BusinessSortId
                    retVal = tasks.OrderBy(Function(x) x.TaskFactorySortId)
                Case Models.TaskManagement.SortFields.ContextName
                    retVal = tasks.OrderBy(Function(x) x.Groupable_TaskContextName)
                Case Models.TaskManagement.SortFields.ContextShortName
                    retVal = tasks.OrderBy(Function(x) x.ContextShortName)
                Case Models.TaskManagement.SortFields.ContextSortId
                    retVal = tasks.OrderBy(Function(x) x.Groupable_TaskContextSort)
                Case Models.TaskManagement.SortFields.CreationDay
                    retVal = tasks.OrderBy(Function(x) x.CreationDay)
                Case Models.TaskManagement.SortFields.CreatorName
                    retVal = tasks.OrderBy(Function(x) x.CreatorName)
                Case Models.TaskManagement.SortFields.CreatorShortName
                    retVal = tasks.OrderBy(Function(x) x.CreatorShortName)
                Case Models.TaskManagement.SortFields.Day
                    retVal = tasks.OrderBy(Function(x) x.Day)
                Case Models.TaskManagement.SortFields.DepartmentShortName
                    retVal = tasks.OrderBy(Function(x) x.TaskDepartmentShortName)
                Case Models.TaskManagement.SortFields.DepartmentSortId
                    retVal = tasks.OrderBy(Function(x) x.TaskDepartmentSortId)
                Case Models.TaskManagement.SortFields.EditorName
                    retVal = tasks.OrderBy(Function(x) x.EditorName)
                Case Models.TaskManagement.SortFields.EditorShortName
                    retVal = tasks.OrderBy(Function(x) x.EditorShortName)
                Case Models.TaskManagement.SortFields.EventName
                    retVal = tasks.OrderBy(Function(x) x.EventName)
                Case Models.TaskManagement.SortFields.Id
                    retVal = tasks.OrderBy(Function(x) x.Id)
                Case Models.TaskManagement.SortFields.IdPrefix
                    retVal = tasks.OrderBy(Function(x) x.IdPrefix)
                Case Models.TaskManagement.SortFields.Kind
                    retVal = tasks.OrderBy(Function(x) CInt(x.Kind))
                Case Models.TaskManagement.SortFields.LastCommentBy
                    retVal = tasks.OrderBy(Function(x) x.LastCommentBy)
                Case Models.TaskManagement.SortFields.LastCommentDay
                    retVal = tasks.OrderBy(Function(x) x.LastCommentDay)
                Case Models.TaskManagement.SortFields.LastEditBy
                    retVal = tasks.OrderBy(Function(x) x.LastEditBy)
                ' LastEditDay is keyed on the LastEdit property; all four helpers use that same
                ' property for this value, so direction and position do not change which data is
                ' compared.
                Case Models.TaskManagement.SortFields.LastEditDay
                    retVal = tasks.OrderBy(Function(x) x.LastEdit)
                Case Models.TaskManagement.SortFields.Marker
                    retVal = tasks.OrderBy(Function(x) CInt(x.Marker))
                Case Models.TaskManagement.SortFields.Name
                    retVal = tasks.OrderBy(Function(x) x.Name)
                Case Models.TaskManagement.SortFields.NumberOfAttachments
                    retVal = tasks.OrderBy(Function(x) x.NumberOfAttachments)
                Case Models.TaskManagement.SortFields.Priority
                    retVal = tasks.OrderBy(Function(x) CInt(x.Priority))
                Case Models.TaskManagement.SortFields.Reminder
                    retVal = tasks.OrderBy(Function(x) x.Reminder)
                Case Models.TaskManagement.SortFields.SortId
                    retVal = tasks.OrderBy(Function(x) x.Id)
                Case Models.TaskManagement.SortFields.SprintName
                    retVal = tasks.OrderBy(Function(x) x.SprintName)
                Case Models.TaskManagement.SortFields.SprintSortId
                    retVal = tasks.OrderBy(Function(x) x.SprintSortId)
                Case Models.TaskManagement.SortFields.SprintState
                    retVal = tasks.OrderBy(Function(x) CInt(x.SprintState))
                Case Models.TaskManagement.SortFields.Stars
                    retVal = tasks.OrderBy(Function(x) x.Stars)
                Case Models.TaskManagement.SortFields.StateName
                    retVal = tasks.OrderBy(Function(x) x.StateName)
                Case Models.TaskManagement.SortFields.StateSortId
                    retVal = tasks.OrderBy(Function(x) x.StateSortId)
                Case Models.TaskManagement.SortFields.TeamName
                    retVal = tasks.OrderBy(Function(x) x.TeamName)
                Case Models.TaskManagement.SortFields.TypeName
                    retVal = tasks.OrderBy(Function(x) x.TypeName)
                Case Models.TaskManagement.SortFields.TypeSortId
                    retVal = tasks.OrderBy(Function(x) x.TypeSortId)
            End Select

            Return retVal
        End Function

        ''' <summary>
        ''' Adds a secondary ascending key with ThenBy. ThenBy keeps the order already built and
        ''' only rearranges tasks that tie on every earlier key.
        ''' </summary>
        Private Function GetTasksFurtherSortedAscendingByField(tasks As IOrderedEnumerable(Of TaskData), field As SortField) As IOrderedEnumerable(Of TaskData)
            ' Starting from the input means a field value with no case below passes the ordering
            ' through unchanged instead of failing.
            Dim retVal = tasks

            Select Case field.Field
                Case Models.TaskManagement.SortFields.BusinessShortName
                    retVal = tasks.ThenBy(Function(x) x.TaskFactoryShortName)
                Case Models.TaskManagement.SortFields.BusinessSortId
                    retVal = tasks.ThenBy(Function(x) x.TaskFactorySortId)
                Case Models.TaskManagement.SortFields.ContextName
                    retVal = tasks.ThenBy(Function(x) x.Groupable_TaskContextName)
                Case Models.TaskManagement.SortFields.ContextShortName
                    retVal = tasks.ThenBy(Function(x) x.ContextShortName)
                Case Models.TaskManagement.SortFields.ContextSortId
                    retVal = tasks.ThenBy(Function(x) x.Groupable_TaskContextSort)
                Case Models.TaskManagement.SortFields.CreationDay
                    retVal = tasks.ThenBy(Function(x) x.CreationDay)
                Case Models.TaskManagement.SortFields.CreatorName
                    retVal = tasks.ThenBy(Function(x) x.CreatorName)
                Case Models.TaskManagement.SortFields.CreatorShortName
                    retVal = tasks.ThenBy(Function(x) x.CreatorShortName)
                Case Models.TaskManagement.SortFields.Day
                    retVal = tasks.ThenBy(Function(x) x.Day)
                Case Models.TaskManagement.SortFields.DepartmentShortName
                    retVal = tasks.ThenBy(Function(x) x.TaskDepartmentShortName)
                Case Models.TaskManagement.SortFields.DepartmentSortId
                    retVal = tasks.ThenBy(Function(x) x.TaskDepartmentSortId)
                Case Models.TaskManagement.SortFields.EditorName
                    retVal = tasks.ThenBy(Function(x) x.EditorName)
                Case Models.TaskManagement.SortFields.EditorShortName
                    retVal = tasks.ThenBy(Function(x) x.EditorShortName)
                Case Models.TaskManagement.SortFields.EventName
                    retVal = tasks.ThenBy(Function(x) x.EventName)
                Case Models.TaskManagement.SortFields.Id
                    retVal = tasks.ThenBy(Function(x) x.Id)
                Case Models.TaskManagement.SortFields.IdPrefix
                    retVal = tasks.ThenBy(Function(x) x.IdPrefix)
                Case Models.TaskManagement.SortFields.Kind
                    ' This uses the same integer conversion as the primary helper, so an enum key
                    ' sorts identically whether it is the primary key or a tie-breaker.
                    retVal = tasks.ThenBy(Function(x) CInt(x.Kind))
                Case Models.TaskManagement.SortFields.LastCommentBy
                    retVal = tasks.ThenBy(Function(x) x.LastCommentBy)
                Case Models.TaskManagement.SortFields.LastCommentDay
                    retVal = tasks.ThenBy(Function(x) x.LastCommentDay)
                Case Models.TaskManagement.SortFields.LastEditBy
                    retVal = tasks.ThenBy(Function(x) x.LastEditBy)
                Case Models.TaskManagement.SortFields.LastEditDay
                    retVal = tasks.ThenBy(Function(x) x.LastEdit)
                Case Models.TaskManagement.SortFields.Marker
                    retVal = tasks.ThenBy(Function(x) CInt(x.Marker))
                Case Models.TaskManagement.SortFields.Name
                    retVal = tasks.ThenBy(Function(x) x.Name)
                Case Models.TaskManagement.SortFields.NumberOfAttachments
                    retVal = tasks.ThenBy(Function(x) x.NumberOfAttachments)
                Case Models.TaskManagement.SortFields.Priority
                    retVal = tasks.ThenBy(Function(x) CInt(x.Priority))
                Case Models.TaskManagement.SortFields.Reminder
                    retVal = tasks.ThenBy(Function(x) x.Reminder)
                Case Models.TaskManagement.SortFields.SortId
                    retVal = tasks.ThenBy(Function(x) x.Id)
                Case Models.TaskManagement.SortFields.SprintName
                    retVal = tasks.ThenBy(Function(x) x.SprintName)
                Case Models.TaskManagement.SortFields.SprintSortId
                    retVal = tasks.ThenBy(Function(x) x.SprintSortId)
                Case Models.TaskManagement.SortFields.SprintState
                    retVal = tasks.ThenBy(Function(x) CInt(x.SprintState))
                Case Models.TaskManagement.SortFields.Stars
                    retVal = tasks.ThenBy(Function(x) x.Stars)
                Case Models.TaskManagement.SortFields.StateName
                    retVal = tasks.ThenBy(Function(x) x.StateName)
                Case Models.TaskManagement.SortFields.StateSortId
                    retVal = tasks.ThenBy(Function(x) x.StateSortId)
                Case Models.TaskManagement.SortFields.TeamName
                    retVal = tasks.ThenBy(Function(x) x.TeamName)
                Case Models.TaskManagement.SortFields.TypeName
                    retVal = tasks.ThenBy(Function(x) x.TypeName)
                Case Models.TaskManagement.SortFields.TypeSortId
                    retVal = tasks.ThenBy(Function(x) x.TypeSortId)
            End Select

            Return retVal
        End Function

        ''' <summary>
        ''' Descending counterpart of the primary helper: it uses the same keys in reverse, so a
        ''' field's largest values come first and Nothing strings come last.
        ''' </summary>
        Private Function GetTasksSortedDescendingByField(tasks As IEnumerable(Of TaskData), field As SortField) As IOrderedEnumerable(Of TaskData)
            Dim retVal As IOrderedEnumerable(Of TaskData) = Nothing

            Select Case field.Field
                Case Models.TaskManagement.SortFields.BusinessShortName
                    retVal = tasks.OrderByDescending(Function(x) x.TaskFactoryShortName)
                Case Models.TaskManagement.SortFields.BusinessSortId
                    retVal = tasks.OrderByDescending(Function(x) x.TaskFactorySortId)
                Case Models.TaskManagement.SortFields.ContextName
                    retVal = tasks.OrderByDescending(Function(x) x.Groupable_TaskContextName)
                Case Models.TaskManagement.SortFields.ContextShortName
                    retVal = tasks.OrderByDescending(Function(x) x.ContextShortName)
                Case Models.TaskManagement.SortFields.ContextSortId
                    retVal = tasks.OrderByDescending(Function(x) x.Groupable_TaskContextSort)
                Case Models.TaskManagement.SortFields.CreationDay
                    retVal = tasks.OrderByDescending(Function(x) x.CreationDay)
                Case Models.TaskManagement.SortFields.CreatorName
                    retVal = tasks.OrderByDescending(Function(x) x.CreatorName)
                Case Models.TaskManagement.SortFields.CreatorShortName
                    retVal = tasks.OrderByDescending(Function(x) x.CreatorShortName)
                Case Models.TaskManagement.SortFields.Day
                    retVal = tasks.OrderByDescending(Function(x) x.Day)
                Case Models.TaskManagement.SortFields.DepartmentShortName
                    retVal = tasks.OrderByDescending(Function(x) x.TaskDepartmentShortName)
                Case Models.TaskManagement.SortFields.DepartmentSortId
                    retVal = tasks.OrderByDescending(Function(x) x.TaskDepartmentSortId)
                Case Models.TaskManagement.SortFields.EditorName
                    retVal = tasks.OrderByDescending(Function(x) x.EditorName)
                Case Models.TaskManagement.SortFields.EditorShortName
                    retVal = tasks.OrderByDescending(Function(x) x.EditorShortName)
                Case Models.TaskManagement.SortFields.EventName
                    retVal = tasks.OrderByDescending(Function(x) x.EventName)
                Case Models.TaskManagement.SortFields.Id
                    retVal = tasks.OrderByDescending(Function(x) x.Id)
                Case Models.TaskManagement.SortFields.IdPrefix
                    retVal = tasks.OrderByDescending(Function(x) x.IdPrefix)
                Case Models.TaskManagement.SortFields.Kind
                    retVal = tasks.OrderByDescending(Function(x) CInt(x.Kind))
                Case Models.TaskManagement.SortFields.LastCommentBy
                    retVal = tasks.OrderByDescending(Function(x) x.LastCommentBy)
                Case Models.TaskManagement.SortFields.LastCommentDay
                    retVal = tasks.OrderByDescending(Function(x) x.LastCommentDay)
                Case Models.TaskManagement.SortFields.LastEditBy
                    retVal = tasks.OrderByDescending(Function(x) x.LastEditBy)
                Case Models.TaskManagement.SortFields.LastEditDay
                    retVal = tasks.OrderByDescending(Function(x) x.LastEdit)
                Case Models.TaskManagement.SortFields.Marker
                    retVal = tasks.OrderByDescending(Function(x) CInt(x.Marker))
                Case Models.TaskManagement.SortFields.Name
                    retVal = tasks.OrderByDescending(Function(x) x.Name)
                Case Models.TaskManagement.SortFields.NumberOfAttachments
                    retVal = tasks.OrderByDescending(Function(x) x.NumberOfAttachments)
                Case Models.TaskManagement.SortFields.Priority
                    retVal = tasks.OrderByDescending(Function(x) CInt(x.Priority))
                Case Models.TaskManagement.SortFields.Reminder
                    retVal = tasks.OrderByDescending(Function(x) x.Reminder)
                Case Models.TaskManagement.SortFields.SortId
                    retVal = tasks.OrderByDescending(Function(x) x.Id)
                Case Models.TaskManagement.SortFields.SprintName
                    retVal = tasks.OrderByDescending(Function(x) x.SprintName)
                Case Models.TaskManagement.SortFields.SprintSortId
                    retVal = tasks.OrderByDescending(Function(x) x.SprintSortId)
                Case Models.TaskManagement.SortFields.SprintState
                    retVal = tasks.OrderByDescending(Function(x) CInt(x.SprintState))
                Case Models.TaskManagement.SortFields.Stars
                    retVal = tasks.OrderByDescending(Function(x) x.Stars)
                Case Models.TaskManagement.SortFields.StateName
                    retVal = tasks.OrderByDescending(Function(x) x.StateName)
                Case Models.TaskManagement.SortFields.StateSortId
                    retVal = tasks.OrderByDescending(Function(x) x.StateSortId)
                Case Models.TaskManagement.SortFields.TeamName
                    retVal = tasks.OrderByDescending(Function(x) x.TeamName)
                Case Models.TaskManagement.SortFields.TypeName
                    retVal = tasks.OrderByDescending(Function(x) x.TypeName)
                Case Models.TaskManagement.SortFields.TypeSortId
                    retVal = tasks.OrderByDescending(Function(x) x.TypeSortId)
            End Select

            Return retVal
        End Function

        ''' <summary>
        ''' Descending tie-breaker. ThenByDescending reverses only this key and leaves the direction
        ''' of every earlier key as it was, so ascending and descending fields can be mixed in one
        ''' list.
        ''' </summary>
        Private Function GetTasksFurtherSortedDescendingByField(tasks As IOrderedEnumerable(Of TaskData), field As SortField) As IOrderedEnumerable(Of TaskData)
            ' As in the ascending tie-breaker, an unmatched field value passes the ordering
            ' through unchanged.
            Dim retVal = tasks

            Select Case field.Field
                Case Models.TaskManagement.SortFields.BusinessShortName
                    retVal = tasks.ThenByDescending(Function(x) x.TaskFactoryShortName)
                Case Models.TaskManagement.SortFields.BusinessSortId
                    retVal = tasks.ThenByDescending(Function(x) x.TaskFactorySortId)
                Case Models.TaskManagement.SortFields.ContextName
                    retVal = tasks.ThenByDescending(Function(x) x.Groupable_TaskContextName)
                Case Models.TaskManagement.SortFields.ContextShortName
                    retVal = tasks.ThenByDescending(Function(x) x.ContextShortName)
                Case Models.TaskManagement.SortFields.ContextSortId
                    retVal = tasks.ThenByDescending(Function(x) x.Groupable_TaskContextSort)
                Case Models.TaskManagement.SortFields.CreationDay
                    retVal = tasks.ThenByDescending(Function(x) x.CreationDay)
                Case Models.TaskManagement.SortFields.CreatorName
                    retVal = tasks.ThenByDescending(Function(x) x.CreatorName)
                Case Models.TaskManagement.SortFields.CreatorShortName
                    retVal = tasks.ThenByDescending(Function(x) x.CreatorShortName)
                Case Models.TaskManagement.SortFields.Day
                    retVal = tasks.ThenByDescending(Function(x) x.Day)
                Case Models.TaskManagement.SortFields.DepartmentShortName
                    retVal = tasks.ThenByDescending(Function(x) x.TaskDepartmentShortName)
                Case Models.TaskManagement.SortFields.DepartmentSortId
                    retVal = tasks.ThenByDescending(Function(x) x.TaskDepartmentSortId)
                Case Models.TaskManagement.SortFields.EditorName
                    retVal = tasks.ThenByDescending(Function(x) x.EditorName)
                Case Models.TaskManagement.SortFields.EditorShortName
                    retVal = tasks.ThenByDescending(Function(x) x.EditorShortName)
                Case Models.TaskManagement.SortFields.EventName
                    retVal = tasks.ThenByDescending(Function(x) x.EventName)
                Case Models.TaskManagement.SortFields.Id
                    retVal = tasks.ThenByDescending(Function(x) x.Id)
                Case Models.TaskManagement.SortFields.IdPrefix
                    retVal = tasks.ThenByDescending(Function(x) x.IdPrefix)
                Case Models.TaskManagement.SortFields.Kind
                    retVal = tasks.ThenByDescending(Function(x) CInt(x.Kind))
                Case Models.TaskManagement.SortFields.LastCommentBy
                    retVal = tasks.ThenByDescending(Function(x) x.LastCommentBy)
                Case Models.TaskManagement.SortFields.LastCommentDay
                    retVal = tasks.ThenByDescending(Function(x) x.LastCommentDay)
                Case Models.TaskManagement.SortFields.LastEditBy
                    retVal = tasks.ThenByDescending(Function(x) x.LastEditBy)
                Case Models.TaskManagement.SortFields.LastEditDay
                    retVal = tasks.ThenByDescending(Function(x) x.LastEdit)
                Case Models.TaskManagement.SortFields.Marker
                    retVal = tasks.ThenByDescending(Function(x) CInt(x.Marker))
                Case Models.TaskManagement.SortFields.Name
                    retVal = tasks.ThenByDescending(Function(x) x.Name)
                Case Models.TaskManagement.SortFields.NumberOfAttachments
                    retVal = tasks.ThenByDescending(Function(x) x.NumberOfAttachments)
                Case Models.TaskManagement.SortFields.Priority
                    retVal = tasks.ThenByDescending(Function(x) CInt(x.Priority))
                Case Models.TaskManagement.SortFields.Reminder
                    retVal = tasks.ThenByDescending(Function(x) x.Reminder)
                Case Models.TaskManagement.SortFields.SortId
                    retVal = tasks.ThenByDescending(Function(x) x.Id)
                Case Models.TaskManagement.SortFields.SprintName
                    retVal = tasks.ThenByDescending(Function(x) x.SprintName)
                Case Models.TaskManagement.SortFields.SprintSortId
                    retVal = tasks.ThenByDescending(Function(x) x.SprintSortId)
                Case Models.TaskManagement.SortFields.SprintState
                    retVal = tasks.ThenByDescending(Function(x) CInt(x.SprintState))
                Case Models.TaskManagement.SortFields.Stars
                    retVal = tasks.ThenByDescending(Function(x) x.Stars)
                Case Models.TaskManagement.SortFields.StateName
                    retVal = tasks.ThenByDescending(Function(x) x.StateName)
                Case Models.TaskManagement.SortFields.StateSortId
                    retVal = tasks.ThenByDescending(Function(x) x.StateSortId)
                Case Models.TaskManagement.SortFields.TeamName
                    retVal = tasks.ThenByDescending(Function(x) x.TeamName)
                Case Models.TaskManagement.SortFields.TypeName
                    retVal = tasks.ThenByDescending(Function(x) x.TypeName)
                Case Models.TaskManagement.SortFields.TypeSortId
                    retVal = tasks.ThenByDescending(Function(x) x.TypeSortId)
            End Select

            ' Returns the extended ordering, which GetSorted passes back in for the next field in
            ' the list.
            Return retVal
        End Function

    End Class
End Namespace
