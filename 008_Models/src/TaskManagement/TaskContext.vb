' Models a context node that can also be handled as an IGroupable item, so grouping code can read
' and write it through the interface. The interface properties for colour, name, sort and icon
' share backing fields with Color, Name, SortId and Icon, so a change through either side shows on
' the other. Groupable_Id and Groupable_ParentId map nullable ids onto the non-nullable ContextUID
' and ParentUID.
Imports Models.Grouping

Namespace TaskManagement
''' <summary>
''' Context node in a hierarchy linked through ContextUID and ParentUID.
''' </summary>
Public Class TaskContext
    Implements IGroupable

    ''' <summary>
    ''' These four fields each back two properties, a plain one and its IGroupable counterpart.
    ''' </summary>
    Private _Color As Integer
    Private _Name As String
    Private _SortId As Integer
    Private _Icon As Byte()

    Public Property Name As String
        Get
            Return _Name
        End Get
        Set(value As String)
            _Name = value
        End Set
    End Property

    Public Property Color As Integer
        Get
            Return _Color
        End Get
        Set(value As Integer)
            _Color = value
        End Set
    End Property

    Public Property SortId As Integer
        Get
            Return _SortId
        End Get
        Set(value As Integer)
            _SortId = value
        End Set
    End Property

    Public Property Icon As Byte()
        Get
            Return _Icon
        End Get
        Set(value As Byte())
            _Icon = value
        End Set
    End Property

    Public Property ContextUID As Guid
    ''' <summary>
    ''' Groupable_ParentId stores Guid.Empty here when it is given Nothing.
    ''' </summary>
    Public Property ParentUID As Guid

    Public Property Groupable_Color As Integer Implements IGroupable.Groupable_Color
        Get
            Return _Color
        End Get
        Set(value As Integer)
            _Color = value
        End Set
    End Property

    Public Property IsDeleted As Boolean

    Public Property Groupable_Name As String Implements IGroupable.Groupable_Name
        Get
            Return _Name
        End Get
        Set(value As String)
            _Name = value
        End Set
    End Property

    Public Property Note As String
    Public Property Shortname As String

    ''' <summary>
    ''' Ruft die Sortierpriorität eines Projektes ab oder legt sie fest.
    ''' </summary>
    Public Property Groupable_Sort As Integer Implements IGroupable.Groupable_Sort
        Get
            Return _SortId
        End Get
        Set(value As Integer)
            _SortId = value
        End Set
    End Property

    Public Property SymbolUID As Guid?

    Public Property Groupable_Icon As Byte() Implements IGroupable.Groupable_Icon
        Get
            Return _Icon
        End Get
        Set(value As Byte())
            _Icon = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the other interface members, this has its own storage and is not tied to any other
    ''' property.
    ''' </summary>
    Public Property Groupable_Type As DateGroupingTypes Implements IGroupable.Groupable_Type

    Public Property Groupable_Id As Guid? Implements IGroupable.Groupable_Id
        Get
            ' The value is widened to nullable, so this never returns Nothing, and an unset id
            ' comes back as Guid.Empty with HasValue True.
            Return Me.ContextUID
        End Get
        Set(value As Guid?)
            ' Nothing is ignored, so the current ContextUID stays unchanged.
            If Not value.HasValue Then Exit Property
            If Equals(Me.ContextUID, value) Then Exit Property
            Me.ContextUID = value.Value
        End Set
    End Property

    Public Property Groupable_ParentId As Guid? Implements IGroupable.Groupable_ParentId
        Get
            Return Me.ParentUID
        End Get
        Set(value As Guid?)
            If Equals(value, Me.ParentUID) Then Exit Property
            ' Nothing clears the parent to Guid.Empty. Reading it back afterwards gives Guid.Empty
            ' with a value, not Nothing.
            Me.ParentUID = If(value.HasValue, value.Value, Guid.Empty)
        End Set
    End Property

End Class
End Namespace
