' Wraps a meeting record so that list views can bucket it by day, by category and by group. The
' copy constructor hands the source to the base class, then copies the source's day, category and
' group values into private fields. Those fields are exposed through the grouping interface
' properties. The two color values are not copied and stay zero until assigned. The general
' IGroupable members are plain auto-properties that this class never sets.
Imports Models.Grouping
Imports Models.MeetingManagement

Namespace MeetingManagement
    Public Class MeetingListItem
        Inherits ListMeeting
        Implements IDateGroupable
        Implements ICategoryGroupable
        Implements IGroupGroupable

        ''' <summary>
        ''' These fields are separate from the inherited meeting properties, so setting a Groupable_
        ''' property changes only the field here and leaves the matching base property untouched.
        ''' </summary>
        Private _CategoryUID As Guid?
        Private _CategoryName As String
        Private _CategorySortId As Integer
        Private _CategoryColor As Integer
        Private _GroupUID As Guid?
        Private _GroupName As String
        Private _GroupSortId As Integer
        Private _GroupColor As Integer
        Private _Day As Date

        ''' <summary>
        ''' Leaves every grouping field at its default: Nothing ids and names, zero sort ids and
        ''' colors, and the minimum Date for the day.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' VB requires the MyBase.New call to come first. The source's values are read once here,
        ''' so later edits to the source meeting do not reach these grouping fields.
        ''' </summary>
        Public Sub New(listMeeting As ListMeeting)
            MyBase.New(listMeeting)
            With listMeeting
                Groupable_Date = .Day
                Groupable_CategoryId = .CategoryUID
                Groupable_CategoryName = .CategoryName
                Groupable_CategorySortId = .CategorySortId
                Groupable_GroupId = .GroupUID
                Groupable_GroupName = .GroupName
                Groupable_GroupSortId = .GroupSortId
            End With
        End Sub

        ''' <summary>
        ''' A shared factory that matches New, so it can be passed as a delegate where a method is
        ''' expected, such as a LINQ Select over ListMeeting items.
        ''' </summary>
        Public Shared Function Create(listMeeting As ListMeeting) As MeetingListItem
            Return New MeetingListItem(listMeeting)
        End Function

#Region "ICategoryGroupable"
        Public Property Groupable_CategoryId As Guid? Implements ICategoryGroupable.Groupable_CategoryId
            Get
                Return _CategoryUID
            End Get
            Set(value As Guid?)
                _CategoryUID = value
            End Set
        End Property

        Public Property Groupable_CategoryName As String Implements ICategoryGroupable.Groupable_CategoryName
            Get
                Return _CategoryName
            End Get
            Set(value As String)
                _CategoryName = value
            End Set
        End Property

        Public Property Groupable_CategorySortId As Integer Implements ICategoryGroupable.Groupable_CategorySortId
            Get
                Return _CategorySortId
            End Get
            Set(value As Integer)
                _CategorySortId = value
            End Set
        End Property

        ''' <summary>
        ''' The constructor does not copy this value, so it reads 0 unless a caller assigns it.
        ''' </summary>
        Public Property Groupable_CategoryColor As Integer Implements ICategoryGroupable.Groupable_CategoryColor
            Get
                Return _CategoryColor
            End Get
            Set(value As Integer)
                _CategoryColor = value
            End Set
        End Property
#End Region

#Region "IGroupGroupable"
        Public Property Groupable_GroupId As Guid? Implements IGroupGroupable.Groupable_GroupId
            Get
                Return _GroupUID
            End Get
            Set(value As Guid?)
                _GroupUID = value
            End Set
        End Property

        Public Property Groupable_GroupName As String Implements IGroupGroupable.Groupable_GroupName
            Get
                Return _GroupName
            End Get
            Set(value As String)
                _GroupName = value
            End Set
        End Property

        Public Property Groupable_GroupSortId As Integer Implements IGroupGroupable.Groupable_GroupSortId
            Get
                Return _GroupSortId
            End Get
            Set(value As Integer)
                _GroupSortId = value
            End Set
        End Property

        ''' <summary>
        ''' Like the category color, this is left at 0 by the constructor and must be set
        ''' separately.
        ''' </summary>
        Public Property Groupable_GroupColor As Integer Implements IGroupGroupable.Groupable_GroupColor
            Get
                Return _GroupColor
            End Get
            Set(value As Integer)
                _GroupColor = value
            End Set
        End Property
#End Region

#Region "IDateGroupable"
        Public Property Groupable_Date As Date Implements IDateGroupable.Groupable_Date
            Get
                Return _Day
            End Get
            Set(value As Date)
                _Day = value
            End Set
        End Property

        ''' <summary>
        ''' These members implement IGroupable, which this class reaches through the grouping
        ''' interfaces it declares. Being auto-properties, they hold only what callers store in
        ''' them.
        ''' </summary>
        Public Property Groupable_Type As DateGroupingTypes Implements IGroupable.Groupable_Type

        Public Property Groupable_Id As Guid? Implements IGroupable.Groupable_Id

        Public Property Groupable_Sort As Integer Implements IGroupable.Groupable_Sort

        Public Property Groupable_Name As String Implements IGroupable.Groupable_Name

        Public Property Groupable_ParentId As Guid? Implements IGroupable.Groupable_ParentId

        Public Property Groupable_Color As Integer Implements IGroupable.Groupable_Color

        Public Property Groupable_Icon As Byte() Implements IGroupable.Groupable_Icon
#End Region

    End Class
End Namespace
