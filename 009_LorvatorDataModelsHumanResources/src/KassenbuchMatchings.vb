''' <summary>
''' Holds one record linking a money account, with optional category and group filters, to a target
''' cost center, plus a Single factor and a description. The operator fields are plain integers
''' whose meaning is not fixed here, and the last four Overridable properties expose the related
''' entities.
''' </summary>
Public Class KassenbuchMatchings

        Public Sub New()
        End Sub

        Public Property MatchingUID() As Guid

        Public Property GeldkontoUID() As Guid

        Public Property KontoKategorieUID() As Guid?

        Public Property KontoGruppeUID() As Guid?

        Public Property KategorieOperator() As Integer

        Public Property GruppeOperator() As Integer

        Public Property KontoOperator() As Integer

        Public Property Kontonummer1() As Integer

        Public Property Kontonummer2() As Integer

        Public Property ZielkostenstelleUID() As Guid

        Public Property Faktor() As Single

        Public Property Bezeichnung() As String

        Public Overridable Property Gruppen() As Gruppen
        Public Overridable Property Kategorien() As Kategorien
        Public Overridable Property Geldkonten() As Geldkonten
        Public Overridable Property FST_Kostenstellen() As FST_Kostenstellen

    End Class
