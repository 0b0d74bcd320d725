' Record holding a schema version number and when it was last updated.
Imports System

Public Class DbSchemaInformationen
    Public Property UID As Guid
    Public Property SchemaVersion As Integer
    Public Property AktualisiertAm As Date

End Class
