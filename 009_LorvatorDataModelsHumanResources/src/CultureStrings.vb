' Data class linking an object Guid to a language id, its name, a default flag and a text.
Imports System

Public Class CultureStrings
    Public Property ObjektUID As Guid
    Public Property SupportedLanguageId As Integer
    Public Property ThreeLetterWindowsLanguageName As String
    Public Property IsDefault As Boolean
    Public Property Bezeichnung As String

End Class
