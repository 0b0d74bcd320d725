' Holds one task's display and relation data, either in its own backing fields or by delegating to
' another ListTask set as its base. Getters prefer the base: value-type properties return the
' base's value whenever a base is set, while String, Byte() and Guid? properties fall back to the
' own field when the base's value is Nothing. Each stored property's setter compares the new value
' with that effective value and, only when they differ, stores it in the own field and writes it
' through to the base, so a wrapper and its base stay in step. Clone and CopyFrom copy every
' effective value through these setters, with Stars carried over through Points.
Imports HumanResourcesEnums
Imports System.Drawing

Namespace TaskManagement
    ''' <summary>
    ''' An instance can wrap another ListTask and then act as a view that reads from it and writes
    ''' through to it. A base may itself have a base, so reads and writes follow the whole chain.
    ''' </summary>
    Public Class ListTask
        Implements ICloneable

        ''' <summary>
        ''' _color starts at -1 rather than 0, so a fresh task whose Color was never assigned
        ''' reports -1. Once a base is set, the base's Color is returned and this field is ignored.
        ''' </summary>
        Public Sub New()
            _color = -1
        End Sub

#Region "Overrides"
        ''' <summary>
        ''' Formats as Name-[TaskUID], with both values read through the base when one is set. For
        ''' example, the name "Report" gives "Report-[", then the Guid in its default hyphenated
        ''' form, then "]". A Nothing name yields a string starting with "-[" because String.Format
        ''' renders Nothing as empty.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return String.Format("{0}-[{1}]", Name, TaskUID.ToString)
        End Function
#End Region

#Region "Base Entity"
        ''' <summary>
        ''' The task this instance delegates to; Nothing means only the own backing fields are used.
        ''' It is held by reference, so writes through this instance change the base object itself.
        ''' </summary>
        Private _base As ListTask

        ''' <summary>
        ''' Returns the current base, or Nothing when none is set. Callers get the same object, so
        ''' changing its properties directly does not touch this instance's own fields.
        ''' </summary>
        Public ReadOnly Property ListTaskInstance As ListTask
            Get
                Return _base
            End Get
        End Property

        ''' <summary>
        ''' Every stored property's setter uses this to decide whether a change must also be written
        ''' to the base.
        ''' </summary>
        Private ReadOnly Property HasBase As Boolean
            Get
                Return Me._base IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Attaching a base copies nothing. From then on, getters return the base's values (for
        ''' String, Byte() and Guid? only when the base's value is not Nothing), while the own
        ''' fields keep their earlier contents underneath. Passing Nothing has the same effect as
        ''' ClearBase. The argument must not be this instance, nor a task whose base chain leads
        ''' back here, or each getter would call itself without end.
        ''' </summary>
        Public Sub SetBase(listTask As ListTask)
            Me._base = listTask
        End Sub

        ''' <summary>
        ''' After detaching, getters return the own fields, which hold whatever was last assigned
        ''' through this instance's setters or CopyFrom. Values changed only on the former base are
        ''' not carried over.
        ''' </summary>
        Protected Sub ClearBase()
            Me._base = Nothing
        End Sub
#End Region

#Region "Properties"

        Private _name As String

        Public Property Name() As String
            Get
                ' If(_base?.Name, _name) returns the base's name when a base is set and its name
                ' is not Nothing, otherwise the own field. For example, base "A" and own "B" gives
                ' "A", while base Nothing and own "B" gives "B".
                Return If(_base?.Name, _name)
            End Get
            Set(value As String)
                ' The check uses the effective value. With a base holding "A", assigning "A"
                ' leaves _name untouched even if it holds something else, and that older value
                ' reappears after ClearBase.
                If Not Object.Equals(Me.Name, value) Then
                    _name = value
                    ' Writing through keeps the base in step; the base's own setter repeats the
                    ' check and forwards to its own base in turn.
                    If Me.HasBase Then _base.Name = value
                End If
            End Set
        End Property


        Private _parentName As String

        Public Property ParentName() As String
            Get
                ' As with Name, a base ParentName of Nothing falls through to the own field, so
                ' this instance's earlier value can show even though the base holds none.
                Return If(_base?.ParentName, _parentName)
            End Get
            Set(value As String)
                If Not Object.Equals(Me.ParentName, value) Then
                    _parentName = value
                    If Me.HasBase Then _base.ParentName = value
                End If
            End Set
        End Property

        Private _parentDeleted As Boolean
        Public Property ParentDeleted As Boolean
            Get
                ' Value-type properties like this one return the base's value whenever a base
                ' exists, even when it is False. This differs from the String properties, which
                ' fall back when the base value is Nothing.
                Return If(_base IsNot Nothing, _base.ParentDeleted, _parentDeleted)
            End Get
            Set(value As Boolean)
                ' Object.Equals boxes both Booleans and compares them by value, giving the same
                ' result as <>.
                If Not Object.Equals(Me.ParentDeleted, value) Then
                    _parentDeleted = value
                    If Me.HasBase Then _base.ParentDeleted = value
                End If
            End Set
        End Property

        Private _kind As TaskArten

        Public Property Kind() As TaskArten
            Get
                Return If(_base IsNot Nothing, _base.Kind, _kind)
            End Get
            Set(value As TaskArten)
                ' Enum values are compared by their underlying value here. Marker's setter uses
                ' Object.Equals instead, which for two values of the same enum gives the same
                ' answer.
                If Me.Kind <> value Then
                    _kind = value
                    If Me.HasBase Then _base.Kind = value
                End If
            End Set
        End Property

        Private _priority As TaskPrioritäten

        Public Property Priority() As TaskPrioritäten
            Get
                Return If(_base IsNot Nothing, _base.Priority, _priority)
            End Get
            Set(value As TaskPrioritäten)
                If Me.Priority <> value Then
                    _priority = value
                    If Me.HasBase Then _base.Priority = value
                End If
            End Set
        End Property

        Private _marker As TaskMarkierungen

        Public Property Marker() As TaskMarkierungen
            Get
                Return If(_base IsNot Nothing, _base.Marker, _marker)
            End Get
            Set(value As TaskMarkierungen)
                If Not Object.Equals(Me.Marker, value) Then
                    _marker = value
                    If Me.HasBase Then _base.Marker = value
                End If
            End Set
        End Property

        Private _Id As Integer

        Public Property Id() As Integer
            Get

                ' An Id of 0 on the base is returned as is; _Id is read only while no base is set.
                Return If(_base IsNot Nothing, _base.Id, _Id)
            End Get
            Set(value As Integer)
                If Me.Id <> value Then
                    _Id = value
                    If Me.HasBase Then _base.Id = value
                End If
            End Set
        End Property

        Private _idPrefix As String

        Public Property IdPrefix() As String
            Get
                ' IdPrefix and Id are separate properties; nothing in this class combines them,
                ' and ToString shows neither.
                Return If(_base?.IdPrefix, _idPrefix)
            End Get
            Set(value As String)
                If Not Object.Equals(Me.IdPrefix, value) Then
                    _idPrefix = value
                    If Me.HasBase Then _base.IdPrefix = value
                End If
            End Set
        End Property

        Private _color As Integer
        Public Property Color As Integer
            Get
                ' Color, StateColor and TypeColor are plain Integers; only Color gets a non-zero
                ' starting value from the constructor.
                Return If(_base IsNot Nothing, _base.Color, _color)
            End Get
            Set(value As Integer)
                If Me.Color <> value Then
                    _color = value
                    If Me.HasBase Then _base.Color = value
                End If
            End Set
        End Property


        Private _showInMyDay As TaskInMyDayAnzeigen
        Public Property ShowInMyDay As TaskInMyDayAnzeigen
            Get
                Return If(_base IsNot Nothing, _base.ShowInMyDay, _showInMyDay)
            End Get
            Set(value As TaskInMyDayAnzeigen)
                If Me.ShowInMyDay <> value Then
                    _showInMyDay = value
                    If Me.HasBase Then _base.ShowInMyDay = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Raw point count. Points reads and writes this same storage, so Stars and Points are two
        ''' views of one value.
        ''' </summary>
        Private _stars As Integer
        ''' <summary>
        ''' Punkteanzahl 1,2,3,5,8,13
        ''' </summary>
        Public Property Stars As Integer
            Get
                Return If(_base IsNot Nothing, _base.Stars, _stars)
            End Get
            Set(value As Integer)
                If Me.Stars <> value Then
                    _stars = value
                    If Me.HasBase Then _base.Stars = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Exposes Stars as a TaskPoints value. A Stars value that TaskPoints defines is cast
        ''' directly, and any other integer reads as P1.
        ''' </summary>
        Public Property Points As TaskPoints
            Get
                ' Enum.IsDefined checks whether the integer in Stars matches one of TaskPoints'
                ' declared values; with a base set, Stars already comes from the base.
                If [Enum].IsDefined(GetType(TaskPoints), Me.Stars) Then
                    Return CType(Me.Stars, TaskPoints)
                End If
                Return TaskPoints.P1
            End Get
            Set(value As TaskPoints)
                ' The enum is compared with the integer by its underlying value, and equal values
                ' skip the write. Otherwise Stars stores that underlying value, which also writes
                ' through to the base.
                If value = Me.Stars Then
                    Exit Property
                End If
                Me.Stars = value
            End Set
        End Property


        Private _visibilityState As TaskAnzeigeStatus

        Public Property VisibilityState() As TaskAnzeigeStatus
            Get
                Return If(_base IsNot Nothing, _base.VisibilityState, _visibilityState)
            End Get
            Set(value As TaskAnzeigeStatus)
                If Me.VisibilityState <> value Then
                    _visibilityState = value
                    If Me.HasBase Then _base.VisibilityState = value

                End If

            End Set
        End Property

        ''' <summary>
        ''' Maps the effective Points to a fixed number by enum member rather than by underlying
        ''' value, so the result is 1, 2, 3, 5, 8 or 13 however TaskPoints numbers its members. For
        ''' example, if Stars holds an integer TaskPoints does not define, Points reads P1 and this
        ''' returns 1.
        ''' </summary>
        Public Function GetPointValue() As Integer

            Select Case Points
                Case TaskPoints.P1
                    Return 1
                Case TaskPoints.P13
                    Return 13
                Case TaskPoints.P2
                    Return 2
                Case TaskPoints.P3
                    Return 3
                Case TaskPoints.P5
                    Return 5
                Case TaskPoints.P8
                    Return 8
                ' Reached only for a TaskPoints member not named above, which counts as 1, the
                ' same as P1.
                Case Else
                    Return 1
            End Select
        End Function


        Private _chapterName As String

        Public Property ChapterName() As String
            Get
                ' ChapterName and ChapterId are independent properties; setting one never updates
                ' the other.
                Return If(_base?.ChapterName, _chapterName)
            End Get
            Set(value As String)
                If Not Object.Equals(Me.ChapterName, value) Then
                    _chapterName = value
                    If Me.HasBase Then _base.ChapterName = value
                End If

            End Set
        End Property


        Private _goalName As String

        Public Property GoalName() As String
            Get
                Return If(_base?.GoalName, _goalName)
            End Get
            Set(value As String)
                If Not Object.Equals(Me.GoalName, value) Then
                    _goalName = value
                    If Me.HasBase Then _base.GoalName = value
                End If

            End Set
        End Property


        Private _editorName As String

        Public Property EditorName() As String
            Get
                Return If(_base?.EditorName, _editorName)
            End Get
            Set(value As String)
                If Not Object.Equals(Me.EditorName, value) Then
                    _editorName = value
                    If Me.HasBase Then _base.EditorName = value
                End If
            End Set
        End Property

        Private _editorShortName As String

        Public Property EditorShortName() As String
            Get
                Return If(_base?.EditorShortName, _editorShortName)
            End Get
            Set(value As String)
                If Not Object.Equals(Me.EditorShortName, value) Then
                    _editorShortName = value
                    If Me.HasBase Then _base.EditorShortName = value
                End If
            End Set
        End Property


        Private _editorImage As Byte()

        Public Property EditorImage() As Byte()
            Get
                Return If(_base?.EditorImage, _editorImage)
            End Get
            Set(value As Byte())
                ' For Byte() values, Object.Equals compares array references. Assigning a new
                ' array with the same bytes therefore still counts as a change and is stored and
                ' written through, and the array itself is kept by reference, not copied.
                If Not Object.Equals(Me.EditorImage, value) Then
                    _editorImage = value
                    If Me.HasBase Then _base.EditorImage = value
                End If
            End Set
        End Property

        Private _creationDay As Date

        Public Property CreationDay() As Date
            Get
                Return If(_base IsNot Nothing, _base.CreationDay, _creationDay)
            End Get
            Set(value As Date)
                ' Object.Equals on two Dates compares their ticks only, so values that differ only
                ' in DateTimeKind count as equal and the assignment is skipped.
                If Not Object.Equals(Me.CreationDay, value) Then
                    _creationDay = value
                    If Me.HasBase Then _base.CreationDay = value
                End If
            End Set
        End Property


        Private _creatorImage As Byte()

        Public Property CreatorImage() As Byte()
            Get
                Return If(_base?.CreatorImage, _creatorImage)
            End Get
            Set(value As Byte())
                If Not Object.Equals(Me.CreatorImage, value) Then
                    _creatorImage = value
                    If Me.HasBase Then _base.CreatorImage = value
                End If
            End Set
        End Property
        Private _creatorName As String

        Public Property CreatorName() As String
            Get
                Return If(_base?.CreatorName, _creatorName)
            End Get
            Set(value As String)
                If Not Object.Equals(Me.CreatorName, value) Then
                    _creatorName = value
                    If Me.HasBase Then _base.CreatorName = value
                End If
            End Set
        End Property

        Private _creatorShortName As String

        Public Property CreatorShortName() As String
            Get
                Return If(_base?.CreatorShortName, _creatorShortName)
            End Get
            Set(value As String)
                If Not Object.Equals(Me.CreatorShortName, value) Then
                    _creatorShortName = value
                    If Me.HasBase Then _base.CreatorShortName = value
                End If
            End Set
        End Property

        Private _stateColor As Integer

        Public Property StateColor() As Integer
            Get
                Return If(_base IsNot Nothing, _base.StateColor, _stateColor)
            End Get
            Set(value As Integer)
                If Me.StateColor <> value Then
                    _stateColor = value
                    If Me.HasBase Then _base.StateColor = value
                End If
            End Set
        End Property

        Private _stateIcon As Byte()

        Public Property StateIcon() As Byte()
            Get
                Return If(_base?.StateIcon, _stateIcon)
            End Get
            Set(value As Byte())
                If Not Object.Equals(Me.StateIcon, value) Then
                    _stateIcon = value
                    If Me.HasBase Then _base.StateIcon = value
                End If
            End Set
        End Property


        Private _stateName As String

        Public Property StateName() As String
            Get
                Return If(_base?.StateName, _stateName)
            End Get
            Set(value As String)
                If Not Object.Equals(Me.StateName, value) Then
                    _stateName = value
                    If Me.HasBase Then _base.StateName = value
                End If
            End Set
        End Property


        Private _stateSortId As Integer

        Public Property StateSortId() As Integer
            Get
                Return If(_base IsNot Nothing, _base.StateSortId, _stateSortId)
            End Get
            Set(value As Integer)
                If Me.StateSortId <> value Then
                    _stateSortId = value
                    If Me.HasBase Then _base.StateSortId = value
                End If
            End Set
        End Property


        Private _stateType As AufgabenStatusInternals

        Public Property StateType() As AufgabenStatusInternals
            Get
                Return If(_base IsNot Nothing, _base.StateType, _stateType)
            End Get
            Set(value As AufgabenStatusInternals)
                If Me.StateType <> value Then
                    _stateType = value
                    If Me.HasBase Then _base.StateType = value
                End If
            End Set
        End Property


        Private _typeColor As Integer

        Public Property TypeColor() As Integer
            Get
                Return If(_base IsNot Nothing, _base.TypeColor, _typeColor)
            End Get
            Set(value As Integer)
                If Me.TypeColor <> value Then
                    _typeColor = value
                    If Me.HasBase Then _base.TypeColor = value
                End If
            End Set
        End Property

        Private _typeIcon As Byte()

        Public Property TypeIcon() As Byte()
            Get
                Return If(_base?.TypeIcon, _typeIcon)
            End Get
            Set(value As Byte())
                If Not Object.Equals(Me.TypeIcon, value) Then
                    _typeIcon = value
                    If Me.HasBase Then _base.TypeIcon = value
                End If
            End Set
        End Property


        Private _typeName As String

        Public Property TypeName() As String
            Get
                Return If(_base?.TypeName, _typeName)
            End Get
            Set(value As String)
                If Not Object.Equals(Me.TypeName, value) Then
                    _typeName = value
                    If Me.HasBase Then _base.TypeName = value
                End If
            End Set
        End Property

        Private _typeSortId As Integer

        Public Property TypeSortId() As Integer
            Get
                Return If(_base IsNot Nothing, _base.TypeSortId, _typeSortId)
            End Get
            Set(value As Integer)
                If Me.TypeSortId <> value Then
                    _typeSortId = value
                    If Me.HasBase Then _base.TypeSortId = value
                End If
            End Set
        End Property
        Private _taskUID As Guid

        Public Property TaskUID() As Guid
            Get
                ' ToString shows this value. Being a plain Guid, a base's Guid.Empty is returned
                ' rather than falling back to the own field.
                Return If(_base IsNot Nothing, _base.TaskUID, _taskUID)
            End Get
            Set(value As Guid)
                If Not Object.Equals(Me.TaskUID, value) Then
                    _taskUID = value
                    If Me.HasBase Then _base.TaskUID = value
                End If
            End Set
        End Property

        Private _parentUID As Guid
        Public Property ParentUID() As Guid
            Get
                Return If(_base IsNot Nothing, _base.ParentUID, _parentUID)
            End Get
            Set(value As Guid)
                If Not Object.Equals(Me.ParentUID, value) Then
                    _parentUID = value
                    If Me.HasBase Then _base.ParentUID = value
                End If
            End Set
        End Property

        Private _rootUID As Guid?
        Public Property RootUID() As Guid?
            Get
                ' Starts from the base's value when a base is set, otherwise from Nothing. The Do
                ' loop runs at most once: it returns that value if it has one and otherwise exits
                ' to the own field. For example, base Nothing and own g gives g, while a base
                ' holding h gives h.
                Dim value As Guid? = If(_base IsNot Nothing, _base.RootUID, New Guid?())
                Do
                    If Not value.HasValue Then
                        Exit Do
                    End If
                    Return value
                Loop
                Return Me._rootUID
            End Get
            Set(value As Guid?)
                ' Object.Equals treats two empty Guid? values as equal and an empty one as
                ' different from any Guid, so clearing a set RootUID to Nothing counts as a
                ' change. With a base, Nothing is written to the base too, and the getter then
                ' falls back to the own field, which is also Nothing.
                If Not Object.Equals(Me.RootUID, value) Then
                    _rootUID = value
                    If Me.HasBase Then _base.RootUID = value
                End If
            End Set
        End Property

        Private _editorUID As Guid?
        Public Property EditorUID() As Guid?
            Get
                Dim value As Guid? = If(_base IsNot Nothing, _base.EditorUID, New Guid?())
                Do
                    If Not value.HasValue Then
                        Exit Do
                    End If
                    Return value
                Loop
                Return Me._editorUID
            End Get
            Set(value As Guid?)
                ' Because the getter falls back, a base EditorUID of Nothing with an own field of
                ' g makes the effective value g. Assigning g then writes nothing, neither to the
                ' field nor to the base, so the base stays Nothing.
                If Not Object.Equals(Me.EditorUID, value) Then
                    _editorUID = value
                    If Me.HasBase Then _base.EditorUID = value
                End If
            End Set
        End Property

        Private _stateUID As Guid?

        Public Property StateUID() As Guid?
            Get
                Dim value As Guid? = If(_base IsNot Nothing, _base.StateUID, New Guid?())
                Do
                    If Not value.HasValue Then
                        Exit Do
                    End If
                    Return value
                Loop
                Return Me._stateUID
            End Get
            Set(value As Guid?)
                If Not Object.Equals(Me.StateUID, value) Then
                    _stateUID = value
                    If Me.HasBase Then _base.StateUID = value
                End If
            End Set
        End Property

        Private _typeUID As Guid?

        Public Property TypeUID() As Guid?
            Get
                Dim value As Guid? = If(_base IsNot Nothing, _base.TypeUID, New Guid?())
                Do
                    If Not value.HasValue Then
                        Exit Do
                    End If
                    Return value
                Loop
                Return Me._typeUID
            End Get
            Set(value As Guid?)
                If Not Object.Equals(Me.TypeUID, value) Then
                    _typeUID = value
                    If Me.HasBase Then _base.TypeUID = value
                End If
            End Set
        End Property

        Private _factoryUID As Guid

        Public Property FactoryUID() As Guid
            Get
                ' A plain Guid rather than Guid?, so an unset factory is Guid.Empty instead of
                ' Nothing, and a base's Guid.Empty is returned as is.
                Return If(_base IsNot Nothing, _base.FactoryUID, _factoryUID)
            End Get
            Set(value As Guid)
                If Not Object.Equals(Me.FactoryUID, value) Then
                    _factoryUID = value
                    If Me.HasBase Then _base.FactoryUID = value
                End If
            End Set
        End Property


        Private _departmentUID As Guid
        Public Property DepartmentUID() As Guid
            Get
                Return If(_base IsNot Nothing, _base.DepartmentUID, _departmentUID)
            End Get
            Set(value As Guid)
                If Not Object.Equals(Me.DepartmentUID, value) Then
                    _departmentUID = value
                    If Me.HasBase Then _base.DepartmentUID = value
                End If
            End Set
        End Property

        Private _assistentUID As Guid?
        Public Property AssistentUID() As Guid?
            Get
                Dim value As Guid? = If(_base IsNot Nothing, _base.AssistentUID, New Guid?())
                Do
                    If Not value.HasValue Then
                        Exit Do
                    End If
                    Return value
                Loop
                Return Me._assistentUID
            End Get
            Set(value As Guid?)
                If Not Object.Equals(Me.AssistentUID, value) Then
                    Me._assistentUID = value
                    If Me.HasBase Then Me._base.AssistentUID = value
                End If
            End Set
        End Property

        Private _contextUID As Guid?
        Public Property ContextUID() As Guid?
            Get
                Dim value As Guid? = If(_base IsNot Nothing, _base.ContextUID, New Guid?())
                Do
                    If Not value.HasValue Then
                        Exit Do
                    End If
                    Return value
                Loop
                Return Me._contextUID
            End Get
            Set(value As Guid?)
                ' Compares against the effective value, which includes the base, like the other
                ' setters.
                If Not Object.Equals(Me.ContextUID, value) Then
                    _contextUID = value
                    If Me.HasBase Then _base.ContextUID = value
                End If
            End Set
        End Property

        Private _creatorUID As Guid
        Public Property CreatorUID() As Guid
            Get
                ' CreatorUID is a plain Guid while EditorUID is Guid?. A task therefore always has
                ' a creator value, Guid.Empty when never set, but may have no editor value at all.
                Return If(_base IsNot Nothing, _base.CreatorUID, _creatorUID)
            End Get
            Set(value As Guid)
                If Not Object.Equals(Me.CreatorUID, value) Then
                    _creatorUID = value
                    If Me.HasBase Then _base.CreatorUID = value
                End If
            End Set
        End Property

        Private _customerId As Guid?
        Public Property CustomerId() As Guid?
            Get
                Dim value As Guid? = If(_base IsNot Nothing, _base.CustomerId, New Guid?())
                Do
                    If Not value.HasValue Then
                        Exit Do
                    End If
                    Return value
                Loop
                Return Me._customerId
            End Get
            Set(value As Guid?)
                If Not Object.Equals(Me.CustomerId, value) Then
                    _customerId = value
                    If Me.HasBase Then _base.CustomerId = value
                End If
            End Set
        End Property

        Private _customerContactPersonId As Guid?
        Public Property CustomerContactPersonId() As Guid?
            Get
                Dim value As Guid? = If(_base IsNot Nothing, _base.CustomerContactPersonId, New Guid?())
                Do
                    If Not value.HasValue Then
                        Exit Do
                    End If
                    Return value
                Loop
                Return Me._customerContactPersonId
            End Get
            Set(value As Guid?)
                If Not Object.Equals(Me.CustomerContactPersonId, value) Then
                    _customerContactPersonId = value
                    If Me.HasBase Then _base.CustomerContactPersonId = value
                End If
            End Set
        End Property

        Private _customerProjectId As Guid?
        Public Property CustomerProjectId() As Guid?
            Get
                Dim value As Guid? = If(_base IsNot Nothing, _base.CustomerProjectId, New Guid?())
                Do
                    If Not value.HasValue Then
                        Exit Do
                    End If
                    Return value
                Loop
                Return Me._customerProjectId
            End Get
            Set(value As Guid?)
                ' The brackets only escape the name; this is the same Object.Equals call used in
                ' the other setters.
                If Not [Object].Equals(Me.CustomerProjectId, value) Then
                    _customerProjectId = value
                    If Me.HasBase Then _base.CustomerProjectId = value
                End If
            End Set
        End Property

        Private _observerUID As Guid?
        Public Property ObserverUID() As Guid?
            Get
                Dim value As Guid? = If(_base IsNot Nothing, _base.ObserverUID, New Guid?())
                Do
                    If Not value.HasValue Then
                        Exit Do
                    End If
                    Return value
                Loop
                Return Me._observerUID
            End Get
            Set(value As Guid?)
                If Not Object.Equals(Me.ObserverUID, value) Then
                    _observerUID = value
                    If Me.HasBase Then _base.ObserverUID = value
                End If
            End Set
        End Property

        Private _teamUID As Guid?
        Public Property TeamUID() As Guid?
            Get
                Dim value As Guid? = If(_base IsNot Nothing, _base.TeamUID, New Guid?())
                Do
                    If Not value.HasValue Then
                        Exit Do
                    End If
                    Return value
                Loop
                Return Me._teamUID
            End Get
            Set(value As Guid?)
                If Not Object.Equals(Me.TeamUID, value) Then
                    _teamUID = value
                    If Me.HasBase Then _base.TeamUID = value
                End If
            End Set
        End Property

        Private _projectUID As Guid
        Public Property ProjectUID() As Guid
            Get
                Return If(_base IsNot Nothing, _base.ProjectUID, _projectUID)
            End Get
            Set(value As Guid)
                If Not Object.Equals(Me.ProjectUID, value) Then
                    _projectUID = value
                    If Me.HasBase Then _base.ProjectUID = value
                End If
            End Set
        End Property


        Private _roomReservationUID As Guid?
        Public Property RoomReservationUID() As Guid?
            Get
                Dim value As Guid? = If(_base IsNot Nothing, _base.RoomReservationUID, New Guid?())
                Do
                    If Not value.HasValue Then
                        Exit Do
                    End If
                    Return value
                Loop
                Return Me._roomReservationUID
            End Get
            Set(value As Guid?)
                If Not Object.Equals(Me.RoomReservationUID, value) Then
                    _roomReservationUID = value
                    If Me.HasBase Then _base.RoomReservationUID = value
                End If
            End Set
        End Property


        Private _sprintUID As Guid?
        Public Property SprintUID() As Guid?
            Get
                Dim value As Guid? = If(_base IsNot Nothing, _base.SprintUID, New Guid?())
                Do
                    If Not value.HasValue Then
                        Exit Do
                    End If
                    Return value
                Loop
                Return Me._sprintUID
            End Get
            Set(value As Guid?)
                If Not Object.Equals(Me.SprintUID, value) Then
                    _sprintUID = value
                    If Me.HasBase Then _base.SprintUID = value
                End If
            End Set
        End Property

        Private _eventUID As Guid?
        Public Property EventUID() As Guid?
            Get
                Dim value As Guid? = If(_base IsNot Nothing, _base.EventUID, New Guid?())
                Do
                    If Not value.HasValue Then
                        Exit Do
                    End If
                    Return value
                Loop
                Return Me._eventUID
            End Get
            Set(value As Guid?)
                If Not Object.Equals(Me.EventUID, value) Then
                    _eventUID = value
                    If Me.HasBase Then _base.EventUID = value
                End If
            End Set
        End Property

        Private _repeatUID As Guid?
        Public Property RepeatUID() As Guid?
            Get
                Dim value As Guid? = If(_base IsNot Nothing, _base.RepeatUID, New Guid?())
                Do
                    If Not value.HasValue Then
                        Exit Do
                    End If
                    Return value
                Loop
                Return Me._repeatUID
            End Get
            Set(value As Guid?)
                If Not Object.Equals(Me.RepeatUID, value) Then
                    _repeatUID = value
                    If Me.HasBase Then _base.RepeatUID = value
                End If
            End Set
        End Property

        Private _storyId As Guid?
        Public Property StoryId() As Guid?
            Get
                Dim value As Guid? = If(_base IsNot Nothing, _base.StoryId, New Guid?())
                Do
                    If Not value.HasValue Then
                        Exit Do
                    End If
                    Return value
                Loop
                Return Me._storyId
            End Get
            Set(value As Guid?)
                If Not Object.Equals(Me.StoryId, value) Then
                    _storyId = value
                    If Me.HasBase Then _base.StoryId = value
                End If
            End Set
        End Property

        Private _chapterId As Guid?
        Public Property ChapterId() As Guid?
            Get
                Dim value As Guid? = If(_base IsNot Nothing, _base.ChapterId, New Guid?())
                Do
                    If Not value.HasValue Then
                        Exit Do
                    End If
                    Return value
                Loop
                Return Me._chapterId
            End Get
            Set(value As Guid?)
                If Not Object.Equals(Me.ChapterId, value) Then
                    _chapterId = value
                    If Me.HasBase Then _base.ChapterId = value
                End If
            End Set
        End Property

        Private _goalId As Guid?
        Public Property GoalId() As Guid?
            Get
                Dim value As Guid? = If(_base IsNot Nothing, _base.GoalId, New Guid?())
                Do
                    If Not value.HasValue Then
                        Exit Do
                    End If
                    Return value
                Loop
                Return Me._goalId
            End Get
            Set(value As Guid?)
                If Not Object.Equals(Me.GoalId, value) Then
                    _goalId = value
                    If Me.HasBase Then _base.GoalId = value
                End If
            End Set
        End Property

        Private _roadmapId As Guid?
        Public Property RoadmapId() As Guid?
            Get
                Dim value As Guid? = If(_base IsNot Nothing, _base.RoadmapId, New Guid?())
                Do
                    If Not value.HasValue Then
                        Exit Do
                    End If
                    Return value
                Loop
                Return Me._roadmapId
            End Get
            Set(value As Guid?)
                If Not Object.Equals(Me.RoadmapId, value) Then
                    _roadmapId = value
                    If Me.HasBase Then _base.RoadmapId = value
                End If
            End Set
        End Property
#End Region

        ''' <summary>
        ''' The copy starts without a base, so its own fields hold the source's effective values,
        ''' read through the source's base. Later edits to either object do not reach the other,
        ''' except that the Byte() arrays are shared by reference.
        ''' </summary>
        Public Overloads Function Clone() As Object Implements ICloneable.Clone
            Dim cp As New ListTask
            ' On the fresh copy, the equality checks skip any value already equal to the default,
            ' which gives the same result as assigning it. Color starts at -1 and is replaced only
            ' when the source's Color differs.
            cp.CopyFrom(Me)
            Return cp

        End Function

        ''' <summary>
        ''' Copies the effective values of task, read through its base if it has one, into this
        ''' instance through the setters. If this instance has a base, every changed value is
        ''' written through to that base too.
        ''' </summary>
        Public Sub CopyFrom(task As ListTask)
            ' task must not be Nothing, because the first read of .Name would throw a
            ' NullReferenceException.
            With task
                ' Each setter touches only its own field and the same property on the base, so the
                ' order of these assignments does not affect the result.
                Name = .Name
                ParentName = .ParentName
                Kind = .Kind
                Id = .Id
                IdPrefix = .IdPrefix
                Color = .Color
                Priority = .Priority
                EditorName = .EditorName
                EditorShortName = .EditorShortName
                EditorImage = .EditorImage
                CreationDay = .CreationDay
                CreatorImage = .CreatorImage
                CreatorName = .CreatorName
                CreatorShortName = .CreatorShortName
                StateColor = .StateColor
                StateIcon = .StateIcon
                StateName = .StateName
                StateSortId = .StateSortId
                StateType = .StateType
                TypeColor = .TypeColor
                TypeIcon = .TypeIcon
                TypeName = .TypeName
                TypeSortId = .TypeSortId
                TaskUID = .TaskUID
                ParentUID = .ParentUID
                RootUID = .RootUID
                EditorUID = .EditorUID
                StateUID = .StateUID
                TypeUID = .TypeUID
                FactoryUID = .FactoryUID
                DepartmentUID = .DepartmentUID
                AssistentUID = .AssistentUID
                ContextUID = .ContextUID
                CreatorUID = .CreatorUID
                CustomerId = .CustomerId
                CustomerContactPersonId = .CustomerContactPersonId
                CustomerProjectId = .CustomerProjectId
                ObserverUID = .ObserverUID
                TeamUID = .TeamUID
                ProjectUID = .ProjectUID
                RoomReservationUID = .RoomReservationUID
                SprintUID = .SprintUID
                EventUID = .EventUID
                RepeatUID = .RepeatUID
                StoryId = .StoryId
                RoadmapId = .RoadmapId
                ParentDeleted = .ParentDeleted
                Marker = .Marker
                ShowInMyDay = .ShowInMyDay
                VisibilityState = .VisibilityState
                ChapterName = .ChapterName
                GoalName = .GoalName
                ChapterId = .ChapterId
                GoalId = .GoalId
                ' Stars is carried over only through Points. A source Stars value that TaskPoints
                ' does not define therefore arrives here as P1's underlying value rather than the
                ' original number.
                Points = .Points
            End With

        End Sub
    End Class
End Namespace
