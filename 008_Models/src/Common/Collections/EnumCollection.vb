Imports Models.Common.Collections

Namespace Common.Collections
    ''' <summary>
    ''' Nothing constrains TEnum to enum types, so any type argument compiles.
    ''' </summary>
    Public Class EnumCollection(Of TEnum)
        Inherits List(Of NameValuePair(Of TEnum))
    End Class

End Namespace
