' Wraps link content interfaces in change notifying objects that forward every property to a base
' instance given to the constructor. Getters read through to the base and, when no base was given,
' fall back to a default: Nothing for strings and nullable values, 0, Guid.Empty, False, a zero
' TimeSpan or the current time. Setters write to the base and call the inherited OnPropertyChanged
' with the property name only when a base exists and the value differs by Object.Equals. With no
' base an assigned value is dropped and later reads still return the fallback.
Option Strict On
Option Explicit On
Option Infer Off

Imports System

Namespace Helpdesk.Tickets.LinkContents

  Public Class DateTimeRangeContentData
    Inherits NotifierObject
    Implements IDateTimeRangeContent

    ''' <summary>
    ''' Holds the real values; it is assigned only in the constructor, so a wrapper built with
    ''' Nothing keeps ignoring every assignment.
    ''' </summary>
    Private contentBase As IDateTimeRangeContent

    Public Sub New(ByVal contentBase As IDateTimeRangeContent)
      Me.contentBase = contentBase
    End Sub

    ''' <summary>
    ''' Guards each setter: without a base there is nothing to write to and no notification is
    ''' raised.
    ''' </summary>
    Private ReadOnly Property BaseSet As Boolean
      Get
        Return contentBase IsNot Nothing
      End Get
    End Property

    Public Property From As DateTime Implements IDateTimeRangeContent.From
      Get
        ' Falls back to DateTime.Now, so without a base each read returns a new current time;
        ' Until read a moment after From comes out slightly later.
        Return If(contentBase?.From, DateTime.Now)
      End Get
      Set(value As DateTime)
        ' Comparing first keeps a repeated assignment silent, e.g. setting From to the value it
        ' already holds neither writes nor notifies.
        If BaseSet AndAlso Not Object.Equals(contentBase.From, value) Then
          contentBase.From = value
          OnPropertyChanged("From")
        End If
      End Set
    End Property

    Public Property Until As DateTime Implements IDateTimeRangeContent.Until
      Get
        Return If(contentBase?.Until, DateTime.Now)
      End Get
      Set(value As DateTime)
        If BaseSet AndAlso Not Object.Equals(contentBase.Until, value) Then
          contentBase.Until = value
          OnPropertyChanged("Until")
        End If
      End Set
    End Property

  End Class


  Public Class DurationContentData
    Inherits NotifierObject
    Implements IDurationContent

    Private contentBase As IDurationContent

    Public Sub New(ByVal contentBase As IDurationContent)
      Me.contentBase = contentBase
    End Sub

    Private ReadOnly Property BaseSet As Boolean
      Get
        Return contentBase IsNot Nothing
      End Get
    End Property

    ''' <summary>
    ''' Unlike the range wrapper, both ends are nullable here and read as Nothing without a base
    ''' instead of the current time.
    ''' </summary>
    Public Property From As DateTime? Implements IDurationContent.From
      Get
        Return contentBase?.From
      End Get
      Set(value As DateTime?)
        ' Object.Equals treats two Nothing values as equal, so clearing an already empty From
        ' raises nothing, while setting a date over Nothing counts as a change.
        If BaseSet AndAlso Not Object.Equals(contentBase.From, value) Then
          contentBase.From = value
          OnPropertyChanged("From")
        End If
      End Set
    End Property

    Public Property Until As DateTime? Implements IDurationContent.Until
      Get
        Return contentBase?.Until
      End Get
      Set(value As DateTime?)
        If BaseSet AndAlso Not Object.Equals(contentBase.Until, value) Then
          contentBase.Until = value
          OnPropertyChanged("Until")
        End If
      End Set
    End Property

    ''' <summary>
    ''' IsOpen and Duration are read only and come straight from the base; setting From or Until
    ''' notifies only under those two names, not for these.
    ''' </summary>
    ReadOnly Property IsOpen As Boolean Implements IDurationContent.IsOpen
      Get
        Return If(contentBase?.IsOpen, False)
      End Get
    End Property

    ReadOnly Property Duration As TimeSpan Implements IDurationContent.Duration
      Get
        ' New TimeSpan() is a zero length, returned when there is no base.
        Return If(contentBase?.Duration, New TimeSpan())
      End Get
    End Property

  End Class

  Public Class ContactContentData
    Inherits NotifierObject
    Implements IContactContent

    Private contentBase As IContactContent

    Public Sub New(ByVal contentBase As IContactContent)
      Me.contentBase = contentBase
    End Sub

    Private ReadOnly Property BaseSet As Boolean
      Get
        Return contentBase IsNot Nothing
      End Get
    End Property

    Public Property ContactId As Guid? Implements IContactContent.ContactId
      Get
        Return contentBase?.ContactId
      End Get
      Set(value As Guid?)
        If BaseSet AndAlso Not Object.Equals(contentBase.ContactId, value) Then
          contentBase.ContactId = value
          OnPropertyChanged("ContactId")
        End If
      End Set
    End Property

    Public Property ContactName As String Implements IContactContent.ContactName
      Get
        Return contentBase?.ContactName
      End Get
      Set(value As String)
        If BaseSet AndAlso Not Object.Equals(contentBase.ContactName, value) Then
          contentBase.ContactName = value
          OnPropertyChanged("ContactName")
        End If
      End Set
    End Property

    ''' <summary>
    ''' These three members implement ICustomerContent, so IContactContent must itself include
    ''' ICustomerContent and this wrapper also serves wherever customer content is expected.
    ''' </summary>
    Public Property CustomerId As Guid? Implements ICustomerContent.CustomerId
      Get
        Return contentBase?.CustomerId
      End Get
      Set(value As Guid?)
        If BaseSet AndAlso Not Object.Equals(contentBase.CustomerId, value) Then
          contentBase.CustomerId = value
          OnPropertyChanged("CustomerId")
        End If
      End Set
    End Property

    Public Property CustomerName As String Implements ICustomerContent.CustomerName
      Get
        Return contentBase?.CustomerName
      End Get
      Set(value As String)
        If BaseSet AndAlso Not Object.Equals(contentBase.CustomerName, value) Then
          contentBase.CustomerName = value
          OnPropertyChanged("CustomerName")
        End If
      End Set
    End Property

    ''' <summary>
    ''' If over the nullable read yields 0 without a base; with a base holding 0, setting 0 again
    ''' raises nothing.
    ''' </summary>
    Public Property CustomerCode As Integer Implements ICustomerContent.CustomerCode
      Get
        Return If(contentBase?.CustomerCode, 0)
      End Get
      Set(value As Integer)
        If BaseSet AndAlso Not Object.Equals(contentBase.CustomerCode, value) Then
          contentBase.CustomerCode = value
          OnPropertyChanged("CustomerCode")
        End If
      End Set
    End Property

  End Class

  ''' <summary>
  ''' Same forwarding pattern for the context id and short name; both read as Nothing without a
  ''' base.
  ''' </summary>
  Public Class ContextContentData
    Inherits NotifierObject
    Implements IContextContent

    Private contentBase As IContextContent

    Public Sub New(ByVal contentBase As IContextContent)
      Me.contentBase = contentBase
    End Sub

    Private ReadOnly Property BaseSet As Boolean
      Get
        Return contentBase IsNot Nothing
      End Get
    End Property

    Public Property ContextId As Guid? Implements IContextContent.ContextId
      Get
        Return contentBase?.ContextId
      End Get
      Set(value As Guid?)
        If BaseSet AndAlso Not Object.Equals(contentBase.ContextId, value) Then
          contentBase.ContextId = value
          OnPropertyChanged("ContextId")
        End If
      End Set
    End Property

    Public Property ContextShortname As String Implements IContextContent.ContextShortname
      Get
        Return contentBase?.ContextShortname
      End Get
      Set(value As String)
        If BaseSet AndAlso Not Object.Equals(contentBase.ContextShortname, value) Then
          contentBase.ContextShortname = value
          OnPropertyChanged("ContextShortname")
        End If
      End Set
    End Property

  End Class

  ''' <summary>
  ''' CreatorId and CreatedAt are not nullable, so without a base they read as Guid.Empty and the
  ''' current time rather than Nothing.
  ''' </summary>
  Public Class CreatorContentData
    Inherits NotifierObject
    Implements ICreatorContent

    Private contentBase As ICreatorContent

    Public Sub New(ByVal contentBase As ICreatorContent)
      Me.contentBase = contentBase
    End Sub

    Private ReadOnly Property BaseSet As Boolean
      Get
        Return contentBase IsNot Nothing
      End Get
    End Property

    Public Property CreatorId As Guid Implements ICreatorContent.CreatorId
      Get
        Return If(contentBase?.CreatorId, Guid.Empty)
      End Get
      Set(value As Guid)
        If BaseSet AndAlso Not Object.Equals(contentBase.CreatorId, value) Then
          contentBase.CreatorId = value
          OnPropertyChanged("CreatorId")
        End If
      End Set
    End Property

    Public Property CreatorName As String Implements ICreatorContent.CreatorName
      Get
        Return contentBase?.CreatorName
      End Get
      Set(value As String)
        If BaseSet AndAlso Not Object.Equals(contentBase.CreatorName, value) Then
          contentBase.CreatorName = value
          OnPropertyChanged("CreatorName")
        End If
      End Set
    End Property

    Public Property CreatorShortname As String Implements ICreatorContent.CreatorShortname
      Get
        Return contentBase?.CreatorShortname
      End Get
      Set(value As String)
        If BaseSet AndAlso Not Object.Equals(contentBase.CreatorShortname, value) Then
          contentBase.CreatorShortname = value
          OnPropertyChanged("CreatorShortname")
        End If
      End Set
    End Property

    ''' <summary>
    ''' As in the range wrapper, each read without a base yields a fresh DateTime.Now.
    ''' </summary>
    Public Property CreatedAt As DateTime Implements ICreatorContent.CreatedAt
      Get
        Return If(contentBase?.CreatedAt, DateTime.Now)
      End Get
      Set(value As DateTime)
        If BaseSet AndAlso Not Object.Equals(contentBase.CreatedAt, value) Then
          contentBase.CreatedAt = value
          OnPropertyChanged("CreatedAt")
        End If
      End Set
    End Property

  End Class

  ''' <summary>
  ''' Forwards customer id, name and code under the same rules as the matching members of the
  ''' contact wrapper.
  ''' </summary>
  Public Class CustomerContentData
    Inherits NotifierObject
    Implements ICustomerContent

    Private contentBase As ICustomerContent

    Public Sub New(ByVal contentBase As ICustomerContent)
      Me.contentBase = contentBase
    End Sub

    Private ReadOnly Property BaseSet As Boolean
      Get
        Return contentBase IsNot Nothing
      End Get
    End Property

    Public Property CustomerId As Guid? Implements ICustomerContent.CustomerId
      Get
        Return contentBase?.CustomerId
      End Get
      Set(value As Guid?)
        If BaseSet AndAlso Not Object.Equals(contentBase.CustomerId, value) Then
          contentBase.CustomerId = value
          OnPropertyChanged("CustomerId")
        End If
      End Set
    End Property

    Public Property CustomerName As String Implements ICustomerContent.CustomerName
      Get
        Return contentBase?.CustomerName
      End Get
      Set(value As String)
        If BaseSet AndAlso Not Object.Equals(contentBase.CustomerName, value) Then
          contentBase.CustomerName = value
          OnPropertyChanged("CustomerName")
        End If
      End Set
    End Property

    Public Property CustomerCode As Integer Implements ICustomerContent.CustomerCode
      Get
        Return If(contentBase?.CustomerCode, 0)
      End Get
      Set(value As Integer)
        If BaseSet AndAlso Not Object.Equals(contentBase.CustomerCode, value) Then
          contentBase.CustomerCode = value
          OnPropertyChanged("CustomerCode")
        End If
      End Set
    End Property

  End Class

  ''' <summary>
  ''' Forwards editor id, name and short name; the id is nullable, so all three read as Nothing
  ''' without a base.
  ''' </summary>
  Public Class EditorContentData
    Inherits NotifierObject
    Implements IEditorContent

    Private contentBase As IEditorContent

    Public Sub New(ByVal contentBase As IEditorContent)
      Me.contentBase = contentBase
    End Sub

    Private ReadOnly Property BaseSet As Boolean
      Get
        Return contentBase IsNot Nothing
      End Get
    End Property


    Public Property EditorId As Guid? Implements IEditorContent.EditorId
      Get
        Return contentBase?.EditorId
      End Get
      Set(value As Guid?)
        If BaseSet AndAlso Not Object.Equals(contentBase.EditorId, value) Then
          contentBase.EditorId = value
          OnPropertyChanged("EditorId")
        End If
      End Set
    End Property

    Public Property EditorName As String Implements IEditorContent.EditorName
      Get
        Return contentBase?.EditorName
      End Get
      Set(value As String)
        If BaseSet AndAlso Not Object.Equals(contentBase.EditorName, value) Then
          contentBase.EditorName = value
          OnPropertyChanged("EditorName")
        End If
      End Set
    End Property

    Public Property EditorShortname As String Implements IEditorContent.EditorShortname
      Get
        Return contentBase?.EditorShortname
      End Get
      Set(value As String)
        If BaseSet AndAlso Not Object.Equals(contentBase.EditorShortname, value) Then
          contentBase.EditorShortname = value
          OnPropertyChanged("EditorShortname")
        End If
      End Set
    End Property

  End Class

End Namespace
