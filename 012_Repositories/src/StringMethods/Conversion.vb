Imports System.Text.RegularExpressions

Namespace Global.StringMethods

    ''' <summary>
    ''' Conversions of user input, in the form the database's store functions give.
    ''' </summary>
    Public Module Conversion

        ''' <summary>
        ''' A telephone number as GetCleanInternationalTelefone stores it: its digits alone, a
        ''' leading + as 00.
        ''' </summary>
        Public Function GetCleanedTelefoneNumber(number As String) As String
            If number Is Nothing Then Return Nothing
            Return If(number.Trim().StartsWith("+"), "00", "") & Regex.Replace(number, "[^0-9]", "")
        End Function

    End Module

End Namespace
