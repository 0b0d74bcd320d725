' Wraps an observable collection so that events from an INotifyList source, filtered by a string
' identifier, become a collection reset and a focus event for bound views. Each constructor
' subscribes to the source's two events, and Dispose removes those handlers, so the source keeps
' calling this collection until it is disposed. A companion attribute marks properties with the
' list identifier they belong to.
Imports System
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.ComponentModel

Public Class ItemObservableCollection(Of T)
    Inherits ObservableCollection(Of T)
    Implements IDisposable

    Private _identifier As String
    Public ReadOnly Property Identifier As String
        Get
            Return _identifier
        End Get
    End Property

    ''' <summary>
    ''' Kept so that Dispose can detach the handlers from the same source they were added to.
    ''' </summary>
    Private _dataSource As INotifyList

    Public Sub New(dataSource As INotifyList, identifier As String)
        If dataSource Is Nothing Then
            Throw New ArgumentNullException(NameOf(dataSource))
        End If

        _identifier = identifier
        _dataSource = dataSource

        AddHandler dataSource.ListContentChanged, AddressOf ListContentChanged
        AddHandler dataSource.FocusItemChanged, AddressOf OnFocusItemChanged
    End Sub

    Public Sub New(list As List(Of T), dataSource As INotifyList, identifier As String)
        MyBase.New(list)
        If dataSource Is Nothing Then
            Throw New ArgumentNullException(NameOf(dataSource))
        End If

        _identifier = identifier
        _dataSource = dataSource

        AddHandler dataSource.ListContentChanged, AddressOf ListContentChanged
        AddHandler dataSource.FocusItemChanged, AddressOf OnFocusItemChanged
    End Sub

    Public Sub New(Collection As IEnumerable(Of T), dataSource As INotifyList, identifier As String)
        MyBase.New(Collection)
        If dataSource Is Nothing Then
            Throw New ArgumentNullException(NameOf(dataSource))
        End If

        _identifier = identifier
        _dataSource = dataSource

        AddHandler dataSource.ListContentChanged, AddressOf ListContentChanged
        AddHandler dataSource.FocusItemChanged, AddressOf OnFocusItemChanged
    End Sub

    Public Delegate Sub ContentItemChangedEventHandler(sender As Object)
    Public Event ContentItemChanged As ContentItemChangedEventHandler

    ''' <summary>
    ''' Only events whose identifier equals this collection's own are handled; the comparison is
    ''' ordinal, and two Nothing identifiers also match. ContentItemChanged fires first. A Reset
    ''' then follows, because the source says nothing about which items changed, so bindings must
    ''' re-read the whole collection.
    ''' </summary>
    Private Sub ListContentChanged(sender As Object, identifier As String)
        If String.Equals(identifier, _identifier) Then
            RaiseEvent ContentItemChanged(Me)
            Me.OnCollectionChanged(New NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset))
        End If
    End Sub

    Public Delegate Sub FocusItemChangedEventHandler(sender As Object, item As Object)
    Public Event FocusItemChanged As FocusItemChangedEventHandler

    Private Sub OnFocusItemChanged(sender As Object, identifier As String, item As Object)
        If String.Equals(identifier, _identifier) Then
            RaiseEvent FocusItemChanged(Me, item)
        End If
    End Sub

    ''' <summary>
    ''' Raises the focus event directly, without going through the data source, so other collections
    ''' on the same source are not told.
    ''' </summary>
    Public Sub FocusItem(item As Object)
        RaiseEvent FocusItemChanged(Me, item)
    End Sub

    Private disposedValue As Boolean
    ''' <summary>
    ''' Handlers are removed only if the first call passes disposing as True. The flag is set either
    ''' way, so any later call does nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                RemoveHandler _dataSource.ListContentChanged, AddressOf ListContentChanged
                RemoveHandler _dataSource.FocusItemChanged, AddressOf OnFocusItemChanged
            End If
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
    End Sub

End Class

''' <summary>
''' Can be placed on one property several times, once for each list identifier.
''' </summary>
<AttributeUsage(AttributeTargets.Property, allowmultiple:=True)>
Public Class ListContentAttribute
    Inherits Attribute

    Public ListIdentifier As String

    Public Sub New(Optional ListIdentifier As String = Nothing)
        Me.ListIdentifier = ListIdentifier
    End Sub

    ''' <summary>
    ''' Returns False only when the cast throws, and the exception is swallowed. A Nothing value
    ''' casts without error, so the result is True with attribute set to Nothing.
    ''' </summary>
    Public Shared Function TryParse(value As Object, ByRef attribute As ListContentAttribute) As Boolean
        Try
            attribute = CType(value, ListContentAttribute)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
