Imports System.Globalization

Namespace Datenbanken
    ''' <summary>
    ''' Base of the database classes: the connection string and the shared helpers that write
    ''' values as SQL literals and read fields with a default.
    ''' </summary>
    Public MustInherit Class Datenbank

        ''' <summary>
        ''' What part of a date ToDBString writes.
        ''' </summary>
        Public Enum EDateConvert
            DateAndTime
        End Enum

        Public MustOverride ReadOnly Property ConnectionString As String

        ''' <summary>
        ''' Writes a value as SQL literal: Nothing and DBNull as NULL, strings and Guids quoted (with
        ''' doubled quotes), dates between # in ISO order, booleans as 1/0, numbers in invariant
        ''' culture.
        ''' </summary>
        Public Shared Function ToDBString(ByVal Value As Object) As String
            If Value Is Nothing OrElse TypeOf Value Is DBNull Then Return "NULL"
            If TypeOf Value Is Date Then Return ToDBString(CDate(Value), CDate(Value), EDateConvert.DateAndTime, False, "#"c, False)
            If TypeOf Value Is Boolean Then Return If(CBool(Value), "1", "0")
            If TypeOf Value Is String OrElse TypeOf Value Is Guid OrElse TypeOf Value Is Char Then
                Return "'" & Value.ToString().Replace("'", "''") & "'"
            End If
            Return Convert.ToString(Value, CultureInfo.InvariantCulture)
        End Function

        ''' <summary>
        ''' Writes a date between the delimiter; NULL when AllowNull is set and the value equals
        ''' NullValue. WithMilliseconds keeps the fraction of the second.
        ''' </summary>
        Public Shared Function ToDBString(ByVal Value As Date, ByVal NullValue As Date, ByVal Convert As EDateConvert,
                                          ByVal AllowNull As Boolean, ByVal Delimiter As Char, ByVal WithMilliseconds As Boolean) As String
            If AllowNull AndAlso Value = NullValue Then Return "NULL"
            Dim format As String = If(WithMilliseconds, "yyyy-MM-dd HH:mm:ss.fff", "yyyy-MM-dd HH:mm:ss")
            Return Delimiter & Value.ToString(format, CultureInfo.InvariantCulture) & Delimiter
        End Function

        ''' <summary>
        ''' Lieferung des Wertes aus dem angegebenen Feld; der Default bei fehlendem Feld, DBNull
        ''' oder einem Wert, der sich nicht umwandeln lässt.
        ''' </summary>
        Public Shared Function Value(Of T)(ByVal Row As DataRow, ByVal FieldName As String, ByVal [Default] As T) As T
            Value = [Default]
            Try
                If Not Row.IsNull(FieldName) Then Value = CType(Row(FieldName), T)
            Catch
            End Try
        End Function

    End Class
End Namespace
