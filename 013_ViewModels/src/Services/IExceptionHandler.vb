' Reports errors to a handler.
Imports System.Runtime.CompilerServices

Namespace Services
    Public Interface IExceptionHandler
        ''' <summary>
        ''' When callMethod is omitted, the compiler fills it with the caller's member name.
        ''' </summary>
        Sub HandleException(title As String, ex As Exception, <CallerMemberName> Optional callMethod As String = Nothing)
        Sub HandleException(ex As String)
    End Interface
End Namespace
