Imports Models.Grouping

Namespace Roadmaps
    ''' <summary>
    ''' Roadmap is a plain data holder. Every property is an auto-property, so nothing here derives
    ''' one value from another or keeps values in step. Callers fill the own fields and the
    ''' Groupable_ fields separately, and grouping code reads the object through IStateGroupable,
    ''' ICategoryGroupable and IGroupGroupable.
    ''' </summary>
    Public Class Roadmap
        Implements IStateGroupable
        Implements ICategoryGroupable
        Implements IGroupGroupable

        ''' <summary>
        ''' Own, category and group colors start at -1, while state color and Groupable_Color keep
        ''' the default 0.
        ''' </summary>
        Public Sub New()
            Color = -1
            Groupable_CategoryColor = -1
            Groupable_GroupColor = -1
        End Sub

        ''' <summary>
        ''' Id and Groupable_Id are separate properties, and setting one leaves the other unchanged,
        ''' so code that groups by Groupable_Id needs that value filled as well.
        ''' </summary>
        Public Property Id As Guid
        ''' <summary>
        ''' ParentId is likewise independent of Groupable_ParentId.
        ''' </summary>
        Public Property ParentId As Guid?
        Public Property RootId As Guid?
        ''' <summary>
        ''' ParentName is stored as given and is not looked up from ParentId in this class.
        ''' </summary>
        Public Property ParentName As String
        Public Property Name As String
        Public Property Shortname As String
        Public Property SortId As Integer
        ''' <summary>
        ''' Color is the roadmap's own color, and nothing copies it to or from Groupable_Color or
        ''' the state, category and group colors.
        ''' </summary>
        Public Property Color As Integer
        Public Property From As Date?
        Public Property Until As Date?
        Public Property Note As String
        Public Property TypeId As Guid?
        ''' <summary>
        ''' The auto-property hands back the same array it was given, so a caller changing the bytes
        ''' changes what this object holds; the same holds for the other icon properties.
        ''' </summary>
        Public Property TypeIcon As Byte()

#Region "IGroupable"


        Public Property Groupable_StateId As Guid? Implements IStateGroupable.Groupable_StateId
        Public Property Groupable_StateName As String Implements IStateGroupable.Groupable_StateName
        Public Property Groupable_StateColor As Integer Implements IStateGroupable.Groupable_StateColor
        Public Property Groupable_StateSort As Integer Implements IStateGroupable.Groupable_StateSort
        Public Property Groupable_StateIcon As Byte() Implements IStateGroupable.Groupable_StateIcon

        Public Property Groupable_CategoryId As Guid? Implements ICategoryGroupable.Groupable_CategoryId
        Public Property Groupable_CategoryName As String Implements ICategoryGroupable.Groupable_CategoryName
        ''' <summary>
        ''' CategoryShortname and GroupShortname are not part of any grouping interface, so code
        ''' that sees the object only through those interfaces cannot read them.
        ''' </summary>
        Public Property CategoryShortname As String
        Public Property Groupable_CategoryColor As Integer Implements ICategoryGroupable.Groupable_CategoryColor
        Public Property Groupable_CategorySortId As Integer Implements ICategoryGroupable.Groupable_CategorySortId

        Public Property Groupable_GroupId As Guid? Implements IGroupGroupable.Groupable_GroupId
        Public Property Groupable_GroupName As String Implements IGroupGroupable.Groupable_GroupName
        Public Property GroupShortname As String
        Public Property Groupable_GroupColor As Integer Implements IGroupGroupable.Groupable_GroupColor
        Public Property Groupable_GroupSortId As Integer Implements IGroupGroupable.Groupable_GroupSortId

        ''' <summary>
        ''' These customer fields implement no interface.
        ''' </summary>
        Public Property CustomerId As Guid?
        Public Property CustomerName As String


#End Region
#Region "GroupItem"
        ''' <summary>
        ''' IsGroup belongs to no interface here and is set by nothing in this class.
        ''' </summary>
        Public Property IsGroup As Boolean

        ''' <summary>
        ''' IGroupable is not listed on the class, so it is reached through at least one of the
        ''' three grouping interfaces.
        ''' </summary>
        Public Property Groupable_Id As Guid? Implements IGroupable.Groupable_Id
        Public Property Groupable_ParentId As Guid? Implements IGroupable.Groupable_ParentId
        Public Property Groupable_Name As String Implements IGroupable.Groupable_Name
        Public Property Groupable_Sort As Integer Implements IGroupable.Groupable_Sort
        Public Property Groupable_Color As Integer Implements IGroupable.Groupable_Color
        Public Property Groupable_Icon As Byte() Implements IGroupable.Groupable_Icon
        ''' <summary>
        ''' The constructor does not set Groupable_Type, so it starts at the enum's zero value.
        ''' </summary>
        Public Property Groupable_Type As DateGroupingTypes Implements IGroupable.Groupable_Type
#End Region
    End Class
End Namespace
