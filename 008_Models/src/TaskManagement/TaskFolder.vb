Imports Models.Grouping

Namespace TaskManagement

    ''' <summary>
    ''' Folder record; IGroupable reads and writes ProjectUID and ParentUID through Groupable_Id and
    ''' Groupable_ParentId.
    ''' </summary>
    Public Class TaskFolder
        Implements IGroupable
        ''' <summary>
        ''' Being non-nullable, an unassigned ProjectUID is Guid.Empty, and Groupable_Id hands that
        ''' value out as it stands.
        ''' </summary>
        Public Property ProjectUID As Guid
        Public Property ParentUID As Guid
        ''' <summary>
        ''' Nothing here ties this name to ParentUID, so changing the parent through ParentUID or
        ''' Groupable_ParentId leaves ParentFolderName as it was.
        ''' </summary>
        Public Property ParentFolderName As String
        Public Property Groupable_Color As Integer Implements IGroupable.Groupable_Color
        Public Property Groupable_Name As String Implements IGroupable.Groupable_Name
        Public Property Shortname As String
        ''' <summary>
        ''' Has no storage of its own: Name and Groupable_Name are two views of one value, so
        ''' setting either changes what both return.
        ''' </summary>
        Public Property Name As String
            Get
                Return Groupable_Name
            End Get
            Set(value As String)
                Groupable_Name = value
            End Set
        End Property
        ''' <summary>
        ''' Stores nothing itself; reads and writes go straight to Groupable_Color, so Color and
        ''' Groupable_Color always agree.
        ''' </summary>
        Public Property Color As Integer
            Get
                Return Groupable_Color
            End Get
            Set(value As Integer)
                Groupable_Color = value
            End Set
        End Property
        ''' <summary>
        ''' Stores nothing itself; it forwards to Groupable_Sort, so setting SortId to 5 makes
        ''' Groupable_Sort read 5 as well.
        ''' </summary>
        Public Property SortId As Integer
            Get
                Return Groupable_Sort
            End Get
            Set(value As Integer)
                Groupable_Sort = value
            End Set
        End Property
        ''' <summary>
        ''' The getter returns the very array held by Groupable_Icon, so changing an element through
        ''' Symbol is also seen through Groupable_Icon.
        ''' </summary>
        Public Property Symbol As Byte()
            Get
                Return Groupable_Icon
            End Get
            Set(value As Byte())
                Groupable_Icon = value
            End Set
        End Property
        Public Property CreatorUID As Guid
        Public Property CreatorName As String
        Public Property OwnerUID As Guid?
        Public Property OwnerName As String
        Public Property CategoryUID As Guid?
        Public Property CategoryName As String
        Public Property GroupUID As Guid?
        Public Property GroupName As String
        Public Property DefaultContextUID As Guid?
        Public Property DefaultContextName As String
        Public Property FolderPrefix As String
        Public Property ValidFrom As Date?
        Public Property ValidUntil As Date?
        Public Property StateUID As Guid?
        Public Property DepartmentUID As Guid?
        Public Property DepartmentColor As Integer
        Public Property DepartmentName As String
        Public Property DepartmentSortId As Integer
        Public Property FactoryUID As Guid
        Public Property FactoryColor As Integer
        Public Property FactoryName As String
        Public Property FactorySortId As Integer
        Public Property IdPrefix As String
        ''' <summary>
        ''' Only the numeric middle part of IdComplete; a zero Id still appears, so prefix "A", Id 0
        ''' and suffix "B" give "A-0-B".
        ''' </summary>
        Public Property Id As Integer
        Public Property IdSuffix As String
        ''' <summary>
        ''' Backing value for SortId, declared here so that IGroupable and SortId share one store.
        ''' </summary>
        Public Property Groupable_Sort As Integer Implements IGroupable.Groupable_Sort
        Public Property DefaultTemplate As String
        Public Property IsDefaultForSupport As Boolean
        Public Property IsDefaultForSimpleTasks As Boolean
        Public Property IsDefaultForInfoTasks As Boolean
        Public Property SymbolUID As Guid?
        Public Property Groupable_Icon As Byte() Implements IGroupable.Groupable_Icon
        ''' <summary>
        ''' No other property here mirrors this one, so it changes only when it is set directly or
        ''' through IGroupable.
        ''' </summary>
        Public Property Groupable_Type As DateGroupingTypes Implements IGroupable.Groupable_Type


        Public ReadOnly Property IdComplete As String
            Get
                ' Nothing parts become empty segments: prefix "A", Id 42 and suffix Nothing give
                ' "A-42-".
                Return String.Format("{0}-{1}-{2}", IdPrefix, Id, IdSuffix)
            End Get
        End Property

        ''' <summary>
        ''' Never returns Nothing, since ProjectUID is a non-nullable Guid.
        ''' </summary>
        Public Property Groupable_Id As Guid? Implements IGroupable.Groupable_Id
            Get
                Return ProjectUID
            End Get
            Set(value As Guid?)
                ' Nothing is ignored, so ProjectUID keeps its previous value.
                If value.HasValue AndAlso Not Equals(value, ProjectUID) Then
                    ProjectUID = value.Value
                End If
            End Set
        End Property

        Public Property Groupable_ParentId As Guid? Implements IGroupable.Groupable_ParentId
            Get
                ' Widens ParentUID to Guid?, so a folder whose parent was never set reads back as
                ' Guid.Empty.
                Return ParentUID
            End Get
            Set(value As Guid?)
                ' A Nothing value never equals the stored Guid, so this branch runs and writes
                ' Guid.Empty even when ParentUID already holds it; a value equal to ParentUID is
                ' skipped.
                If Not Equals(ParentUID, value) Then
                    ' Nothing is stored as Guid.Empty, so reading this property back gives
                    ' Guid.Empty, not Nothing.
                    ParentUID = If(value.HasValue, value.GetValueOrDefault(), Guid.Empty)
                End If
            End Set
        End Property
    End Class
End Namespace
