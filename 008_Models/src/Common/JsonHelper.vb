' Pairs a display name with a typed value, plus optional color and image, and builds lists of such
' pairs from a string-conversion delegate. The lists come from all values of an enum type T, from
' an enum minus some excluded values, or from a caller-supplied set of values, and some overloads
' then sort them. An extension method removes pairs by value afterwards.
Namespace Common
Public Class NameValuePair(Of T)
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(name As String, value As T)
        Me.Name = name
        Me.Value = value
    End Sub

    Public Sub New(KeyValuePair As KeyValuePair(Of T, String))
        ' The key becomes Value and the string becomes Name, so the pair's order is reversed.
        Me.New(KeyValuePair.Value, KeyValuePair.Key)
    End Sub

    Public Property Color As Integer
    Public Property Image As Byte()
    Public Property Name As String
    Public Property Value As T

    Public Delegate Function EnumAsStringDelegate(EnumValue As T) As String

    Public Shared Function CreateList(EnumAsString As EnumAsStringDelegate) As List(Of NameValuePair(Of T))
        Dim Result As New List(Of NameValuePair(Of T))
        ' T must be an enum type here, because Enum.GetValues throws for any other type.
        For Each Value As T In [Enum].GetValues(GetType(T))
            Result.Add(New NameValuePair(Of T)(EnumAsString(Value), Value))
        Next
        Return Result
    End Function

    Public Shared Function CreateList(Of TSortKey)(EnumAsString As EnumAsStringDelegate, orderFunction As Func(Of NameValuePair(Of T), TSortKey)) As List(Of NameValuePair(Of T))
        Dim Result As New List(Of NameValuePair(Of T))
        For Each Value As T In [Enum].GetValues(GetType(T))
            Result.Add(New NameValuePair(Of T)(EnumAsString(Value), Value))
        Next
        ' A null orderFunction keeps the order given by Enum.GetValues; otherwise OrderBy sorts
        ' stably, so entries with equal keys keep their relative order.
        If orderFunction IsNot Nothing Then
            Result = Result.OrderBy(orderFunction).ToList()
        End If

        Return Result
    End Function

    ''' <summary>
    ''' List contains all values from T Exception excludeValues
    ''' </summary>
    Public Shared Function CreateList(EnumAsString As EnumAsStringDelegate, excludeValues As T()) As List(Of NameValuePair(Of T))
        Dim Result As New List(Of NameValuePair(Of T))
        For Each Value As T In [Enum].GetValues(GetType(T))
            ' Values matching any entry of excludeValues are skipped; an empty array keeps every
            ' enum value.
            If Not excludeValues.Contains(Value) Then
                Result.Add(New NameValuePair(Of T)(EnumAsString(Value), Value))
            End If
        Next
        Return Result
    End Function

    ''' <summary>
    ''' List contains only the value which are included in usableValues
    ''' </summary>
    Public Shared Function CreateList(EnumAsString As EnumAsStringDelegate, usableValues As IEnumerable(Of T)) As List(Of NameValuePair(Of T))
        Dim Result As New List(Of NameValuePair(Of T))
        ' Unlike the enum overloads, this one uses the given sequence as is, in its order, so
        ' duplicates give duplicate pairs and T need not be an enum.
        For Each Value As T In usableValues
            Result.Add(New NameValuePair(Of T)(EnumAsString(Value), Value))
        Next
        Return Result
    End Function

    ''' <summary>
    ''' List contains only the value which are included in usableValues
    ''' </summary>
    Public Shared Function CreateList(Of TSortKey)(EnumAsString As EnumAsStringDelegate, orderFunction As Func(Of NameValuePair(Of T), TSortKey), usableValues As IEnumerable(Of T)) As List(Of NameValuePair(Of T))
        Dim Result As New List(Of NameValuePair(Of T))
        For Each Value As T In usableValues
            Result.Add(New NameValuePair(Of T)(EnumAsString(Value), Value))
        Next
        ' As in the enum overload, the sort only runs when a key function is passed.
        If orderFunction IsNot Nothing Then
            Result = Result.OrderBy(orderFunction).ToList()
        End If
        Return Result
    End Function
End Class

Public Module NameValuePairListExtensions
    <System.Runtime.CompilerServices.Extension>
    Function [Except](Of T)(list As List(Of NameValuePair(Of T)), exceptedValues As IEnumerable(Of T)) As List(Of NameValuePair(Of T))
        ' Filters on Value and returns a new list, leaving the source list unchanged. For example,
        ' pairs with values A, B, C and exceptedValues {B} give A, C.
        Return list.Where(Function(s) Not exceptedValues.Contains(s.Value)).ToList()
    End Function
End Module
End Namespace
