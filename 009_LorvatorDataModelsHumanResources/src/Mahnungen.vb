''' <summary>
''' Holds one record with two amounts, a date and links to a contract, a process and a type.
''' CopyFrom overwrites every scalar value except MahnungUID. There is no constructor, so the
''' reference navigations start as Nothing.
''' </summary>
Public Class Mahnungen

    '''<summary>
    '''Kopiert die relevanten Feldwerte von der übergebenen Mahnung in die diese Mahnungen
    '''</summary>
    Public Sub CopyFrom(warning As Mahnungen)

        ' warning must not be Nothing, since it is read without a check.
        ArtUID = warning.ArtUID
        Datum = warning.Datum
        Mahngebühr = warning.Mahngebühr
        OffenerBetrag = warning.OffenerBetrag
        VertragUID = warning.VertragUID
        VorgangUID = warning.VorgangUID

    End Sub

    Public Property MahnungUID As Guid
    Public Property VertragUID As Nullable(Of Guid)
    Public Property VorgangUID As Nullable(Of Guid)
    Public Property ArtUID As Guid
    Public Property Datum As Date
    Public Property Mahngebühr As Decimal
    Public Property OffenerBetrag As Decimal

    Public Overridable Property Mahnarten As Mahnarten
    Public Overridable Property Vorgänge As Vorgänge
    Public Overridable Property Verträge As Verträge

End Class
