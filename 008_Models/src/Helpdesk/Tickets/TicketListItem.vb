' Abstract base for ticket list entries, each of which reports its kind and sort key. The
' constructor collects the interfaces the concrete type implements. It then builds ten
' content-data wrappers, and each one is bound to the owner item if that item implements the
' matching content interface, or to Nothing otherwise. Changes from all wrappers go to the owner's
' Content_PropertyChanged, which re-raises them as the owner's PropertyChanged. Dispose removes
' those listeners again.
Imports ExtensionMethods
Imports Models.Helpdesk.Tickets.LinkContents

Namespace Helpdesk.Tickets
Public MustInherit Class TicketListItem
    Implements IDisposable
    Implements ComponentModel.INotifyPropertyChanged

    Public Enum Kind
        Ticket
        Task
        Meeting
        Group
    End Enum

    Public MustOverride ReadOnly Property ItemKind As Kind
    Public MustOverride ReadOnly Property SortId As Integer

    Public Property Id As Guid
    Public Property ParentId As Guid?
    Public Property TicketId As Guid
    Public Property Titel As String

    ''' <summary>
    ''' These are the interfaces of the runtime type, and GetContent checks membership against this
    ''' set.
    ''' </summary>
    Private ReadOnly Property Contents As IEnumerable(Of Type)

    Public Sub New(Optional ByVal base As TicketListItem = Nothing)
        ' GetType returns the runtime type here, so interfaces declared by the derived class are
        ' included even though this runs in the base constructor.
        _Contents = If(Me.GetContents(), New Type() {})

        ' When a base item is given, it backs the wrappers and receives their events; otherwise
        ' this instance fills both roles. For example, a new MeetingItem gives b = Me, so
        ' StateData wraps the meeting and FolderData wraps Nothing.
        Dim b As TicketListItem = If(base, Me)
        ' This is kept so that Dispose detaches the same handler that was attached, even when it
        ' belongs to another item.
        listenerOwner = b
        ' Only the identity fields are copied; the content the wrappers read and write stays on
        ' the base item.
        If base IsNot Nothing Then
            Id = base.Id
            ParentId = base.ParentId
            TicketId = base.TicketId
            Titel = base.Titel
        End If

        _ContactData = New ContactContentData(b.GetContent(Of IContactContent))
        _ContextData = New ContextContentData(b.GetContent(Of IContextContent))
        _CreatorData = New CreatorContentData(b.GetContent(Of ICreatorContent))
        _CustomerData = New CustomerContentData(b.GetContent(Of ICustomerContent))
        _DateTimeRangeData = New DateTimeRangeContentData(b.GetContent(Of IDateTimeRangeContent))
        _DurationData = New DurationContentData(b.GetContent(Of IDurationContent))
        _EditorData = New EditorContentData(b.GetContent(Of IEditorContent))
        _FolderData = New FolderContentData(b.GetContent(Of IFolderContent))
        _StateData = New StateContentData(b.GetContent(Of IStateContent))
        _TypeData = New TypeContentData(b.GetContent(Of ITypeContent))

        ' The handler belongs to b, so when a base is given, wrapper changes surface as the base
        ' item's PropertyChanged and not as this item's.
        NotifierObject.AddListeners({ContactData,
                                    ContextData,
                                    CreatorData,
                                    CustomerData,
                                    DateTimeRangeData,
                                    DurationData,
                                    EditorData,
                                    FolderData,
                                    StateData,
                                    TypeData},
                                     AddressOf b.Content_PropertyChanged)
    End Sub

    Public Event PropertyChanged As ComponentModel.PropertyChangedEventHandler Implements ComponentModel.INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' The wrapper's event args are passed on unchanged so the property name survives, and the
    ''' sender becomes this item.
    ''' </summary>
    Public Sub Content_PropertyChanged(sender As Object, e As ComponentModel.PropertyChangedEventArgs)
        RaiseEvent PropertyChanged(Me, e)
    End Sub

    Public ReadOnly Property ContactData As ContactContentData
    Public ReadOnly Property ContextData As ContextContentData
    Public ReadOnly Property CreatorData As CreatorContentData
    Public ReadOnly Property CustomerData As CustomerContentData
    Public ReadOnly Property DateTimeRangeData As DateTimeRangeContentData
    Public ReadOnly Property DurationData As DurationContentData
    Public ReadOnly Property EditorData As EditorContentData
    Public ReadOnly Property FolderData As FolderContentData
    Public ReadOnly Property StateData As StateContentData
    Public ReadOnly Property TypeData As TypeContentData


    Private Function GetContents() As IEnumerable(Of Type)
        Return Me.GetType.GetInterfaces
    End Function

    ''' <summary>
    ''' Returns this instance cast to TContent only when the runtime type's interface list contains
    ''' that exact type; otherwise it returns Nothing. For example, GetContent(Of IFolderContent) on
    ''' a MeetingItem gives Nothing.
    ''' </summary>
    Public Function GetContent(Of TContent)() As TContent
        Dim content As TContent

        Dim contentType As Type = GetType(TContent)
        If Contents.Contains(contentType) Then
            content = CType(CObj(Me), TContent)
        Else
            content = Nothing
        End If

        Return content
    End Function

    Public Overrides Function ToString() As String
        ' The result is Nothing when no title is set.
        Return Titel
    End Function

    Private disposedValue As Boolean
    Private ReadOnly listenerOwner As TicketListItem
    ''' <summary>
    ''' The disposedValue guard means listeners are removed at most once; a call with disposing
    ''' False skips removal but still marks the item disposed.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                NotifierObject.RemoveListeners({ContactData,
                                                ContextData,
                                                CreatorData,
                                                CustomerData,
                                                DateTimeRangeData,
                                                DurationData,
                                                EditorData,
                                                FolderData,
                                                StateData,
                                                TypeData},
                                                AddressOf listenerOwner.Content_PropertyChanged)
            End If
        End If
        Me.disposedValue = True
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
    End Sub

End Class
End Namespace
