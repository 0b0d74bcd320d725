Imports Models.Common.Collections

Namespace Common.Collections
    ''' <summary>
    ''' Nothing constrains TEnum to enum types, so any type argument compiles.
    ''' </summary>
    Public Class EnumCollection(Of TEnum)
        Inherits List(Of NameValuePair(Of TEnum))

        ''' <summary>
        ''' Holds every value of TEnum, each named by getName.
        ''' </summary>
        Public Sub New(getName As Func(Of TEnum, String))
            MyBase.New(NameValuePair(Of TEnum).CreateList(Function(value) getName(value)))
        End Sub
    End Class

End Namespace
