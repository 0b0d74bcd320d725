''' <summary>
''' Stores an ID, label, sort position and integer flags, with SystemProgramme starting as an empty
''' HashSet. CopyFrom overwrites all six scalar properties from another instance, including the
''' BasisArtikelUID key, but leaves SystemProgramme untouched. Passing Nothing throws on the first
''' member access.
''' </summary>
Public Class Basisartikel
    Public Property BasisArtikelUID As System.Guid
    Public Property ArtikelID As Integer
    Public Property Bezeichnung As String
    Public Property Aktuell As Integer
    Public Property SortID As Integer
    Public Property DongleUserCode As Integer

    Public Overridable Property SystemProgramme As ICollection(Of SystemProgramme) = New HashSet(Of SystemProgramme)

    Public Sub CopyFrom(article As Basisartikel)

        With article

            Me.Aktuell = .Aktuell
            Me.ArtikelID = .ArtikelID
            Me.BasisArtikelUID = .BasisArtikelUID
            Me.Bezeichnung = .Bezeichnung
            Me.DongleUserCode = .DongleUserCode
            Me.SortID = .SortID

        End With

    End Sub

End Class
