' Holds one article's price, its three tax rates, an optional validity window, and the display
' data of its category and group. GetTaxSet maps a VorgangMwStTypen value to the matching tax
' field, so callers never choose the rate themselves. CompleteName builds a combined label for
' display.
Imports HumanResourcesEnums

Namespace CustomerManagement
Public Class ProcessArticle

  Public Property ArticleUID As Guid

  Public Property BaseArticleUID As Guid

  Public Property Id As Integer

  Public Property IsFavorite As Boolean

  Public Property Kind As Vorgangsarten

  Public Property Name As String

  Public Property Price As Decimal

  Public Property TaxSetEU As Decimal

  Public Property TaxSetNormal As Decimal

  Public Property TaxSetOutOfHouse As Decimal

  Public Property Type As VorgangsartikelTypen

  Public Property ValidFrom As Nullable(Of Date)

  Public Property ValidTo As Nullable(Of Date)

  Public Property CategoryColor As Integer

  Public Property CategoryName As String

  Public Property CategoryShortname As String

  Public Property CategoryUID As Nullable(Of Guid)

  Public Property GroupColor As Integer

  Public Property GroupName As String

  Public Property GroupShortname As String

  Public Property GroupUID As Nullable(Of Guid)

  Public Property LastUsed As Nullable(Of Date)

  Public ReadOnly Property CompleteName As String
    Get
      ' Id and Name are joined with " - ", so Id 12 and Name "Coffee" give "12 - Coffee".
      Return String.Format("{0} - {1}", Id, Name)
    End Get
  End Property

  Public Function GetTaxSet(taxType As VorgangMwStTypen) As Decimal

    Select Case taxType

      Case VorgangMwStTypen.Normal
        Return TaxSetNormal

      Case VorgangMwStTypen.OutOfHouse
        Return TaxSetOutOfHouse

      Case VorgangMwStTypen.EU
        Return TaxSetEU

      Case Else
        ' Any other tax type returns Nothing, which is 0 for Decimal, so an unmatched type yields
        ' a zero rate and raises no error.
        Return Nothing
    End Select
  End Function
End Class
End Namespace
