' Pairs a display name with a typed value, plus an optional image, color and parent Guid, for use
' as items in bound lists and combo boxes. The shared factories walk every member of an enum type
' T, or any supplied sequence, and wrap each one in a pair whose name comes from a caller-supplied
' delegate. ImageBuffer and ColorArgb take bytes and an integer and convert them into the Image
' and Color properties, so serialized data can fill those properties.
Imports System.ComponentModel

Public Class NameValuePair(Of T)

    Public Property Name As String

    Public Property Value As T

    Public Property Image As Drawing.Image

    Public Property Color As Drawing.Color

    Public Property ParentUID As Guid

    Public WriteOnly Property ImageBuffer As Byte()
        Set(value As Byte())
            ' Decodes the bytes as a bitmap image; assigning Nothing clears Image instead of
            ' failing.
            Me.Image = If(value Is Nothing, Nothing, New Bitmap(New IO.MemoryStream(value)))
        End Set
    End Property

    ''' <summary>
    ''' ColorArgb is a view over Color, so setting either one changes both.
    ''' </summary>
    Public Property ColorArgb As Integer
        Get
            Return Me.Color.ToArgb()
        End Get
        Set(value As Integer)
            Me.Color = Drawing.Color.FromArgb(value)
        End Set
    End Property

    Public Sub New()

    End Sub

    Public Sub New(ByVal name As String, ByVal value As T)

        Me.Name = name
        Me.Value = value

    End Sub

    Public Sub New(ByVal KeyValuePair As KeyValuePair(Of T, String))

        ' The pair's key becomes Value and its string becomes Name, so the two parts swap places
        ' relative to the argument's order.
        Me.New(KeyValuePair.Value, KeyValuePair.Key)

    End Sub

    <Obsolete("Use property value instead")>
    Public Property EnumValue As T
        Get
            Return Me.Value
        End Get
        Set(value As T)
            Me.Value = value
        End Set
    End Property

    Public Shared Function CreateList(ByVal EnumAsString As EnumAsStringDelegate) As List(Of NameValuePair(Of T))

        Dim _NameValuePairs As New List(Of NameValuePair(Of T))

        ' T must be an enum type, otherwise GetValues throws; each enum member yields one pair, in
        ' the order GetValues returns them.
        For Each Value As T In [Enum].GetValues(GetType(T))
            _NameValuePairs.Add(New NameValuePair(Of T)(EnumAsString.Invoke(Value), Value))
        Next

        Return _NameValuePairs

    End Function

    Public Shared Function CreateList(ByVal EnumAsString As EnumAsStringDelegate, ByVal EnumIconGetter As EnumIconDelegate) As List(Of NameValuePair(Of T))

        ' A missing icon getter falls back to the name-only overload, which leaves Image unset.
        If EnumIconGetter Is Nothing Then Return CreateList(EnumAsString)

        Dim _NameValuePairs As New List(Of NameValuePair(Of T))

        For Each Value As T In [Enum].GetValues(GetType(T))
            _NameValuePairs.Add(New NameValuePair(Of T)(EnumAsString.Invoke(Value), Value) With {.Image = EnumIconGetter.Invoke(Value)})
        Next

        Return _NameValuePairs

    End Function

    Public Shared Function CreateBindingList(ByVal EnumAsString As EnumAsStringDelegate) As BindingList(Of NameValuePair(Of T))

        Dim _NameValuePairs As New BindingList(Of NameValuePair(Of T))

        For Each Value As T In [Enum].GetValues(GetType(T)).OfType(Of T)()
            _NameValuePairs.Add(New NameValuePair(Of T) With {.Value = Value, .Name = EnumAsString.Invoke(Value)})
        Next

        Return _NameValuePairs

    End Function

    Public Shared Function CreateBindingList(Of V)(values As IEnumerable(Of V), getValueAsString As getValueAsStringDelegate(Of V), getValueAsType As getValueAsTypeDelegate(Of V)) As BindingList(Of NameValuePair(Of T))

        Dim namevaluepairs = New BindingList(Of NameValuePair(Of T))

        For Each value As V In values
            ' Unlike the enum overloads, T need not be an enum here: the two delegates map each
            ' source item of type V to a name and a T value.
            namevaluepairs.Add(New NameValuePair(Of T) With {.Name = getValueAsString(value), .Value = getValueAsType(value)})
        Next

        Return namevaluepairs

    End Function

    Public Delegate Function EnumAsStringDelegate(ByVal EnumValue As T) As String

    Public Delegate Function EnumIconDelegate(ByVal EnumValue As T) As Drawing.Image

    Public Delegate Function getValueAsStringDelegate(Of V)(value As V) As String

    Public Delegate Function getValueAsTypeDelegate(Of V)(value As V) As T

End Class
