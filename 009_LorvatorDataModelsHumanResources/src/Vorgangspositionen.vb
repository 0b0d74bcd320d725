''' <summary>
''' Holds one position row with quantity, price, discount, VAT and totals, plus Guid keys for its
''' parent and optional related records. CopyFrom fills an existing instance from another, so the
''' target keeps its own identity.
''' </summary>
Public Class Vorgangspositionen
    ''' <summary>
    ''' Copies scalar values one by one, so VorgangspositionUID, the three Service fields and all
    ''' navigation properties keep the target's values. Strings and nullable Guids are assigned
    ''' directly, so a null source value becomes null here, and a Nothing argument throws
    ''' NullReferenceException.
    ''' </summary>
    Public Sub CopyFrom(ByVal position As Vorgangspositionen)
        Me.Anzahl = position.Anzahl
        Me.ArtikelUID = position.ArtikelUID
        Me.AusgabeGesamt = position.AusgabeGesamt
        Me.Einheit = position.Einheit
        Me.Einschublevel = position.Einschublevel
        Me.Gesamt = position.Gesamt
        Me.InSummierung = position.InSummierung
        Me.IstOption = position.IstOption
        Me.MwStBetrag = position.MwStBetrag
        Me.MwStSatz = position.MwStSatz
        Me.MwStTyp = position.MwStTyp
        Me.Notiz = position.Notiz
        Me.Optionsgruppe = position.Optionsgruppe
        Me.Position = position.Position
        Me.PositionsgruppeUID = position.PositionsgruppeUID
        Me.Preis = position.Preis
        Me.PrintStyleUID = position.PrintStyleUID
        Me.Rabattbetrag = position.Rabattbetrag
        Me.Rabattsatz = position.Rabattsatz
        Me.Text = position.Text
        ' The parent key is copied too, so the copy belongs to the same parent unless VorgangUID
        ' is changed afterwards.
        Me.VorgangUID = position.VorgangUID
        Me.Zeilentyp = position.Zeilentyp
    End Sub

    ''' <summary>
    ''' CopyFrom never touches this key, so a target given a fresh key keeps it instead of taking
    ''' the source's.
    ''' </summary>
    Public Property VorgangspositionUID As System.Guid
    Public Property VorgangUID As System.Guid
    Public Property ArtikelUID As System.Nullable(Of System.Guid)
    Public Property Position As Integer
    Public Property Text As String
    Public Property Anzahl As Integer
    Public Property Preis As Decimal
    Public Property Rabattsatz As Decimal
    Public Property Rabattbetrag As Decimal
    Public Property Gesamt As Decimal
    Public Property IstOption As Boolean
    Public Property Zeilentyp As Integer
    Public Property Einheit As String
    Public Property AusgabeGesamt As Integer
    Public Property MwStTyp As Integer
    Public Property MwStSatz As Decimal
    Public Property MwStBetrag As Decimal
    Public Property Optionsgruppe As Integer
    Public Property InSummierung As Integer
    Public Property Einschublevel As Integer
    Public Property Notiz As String
    Public Property PrintStyleUID As System.Nullable(Of System.Guid)
    Public Property PositionsgruppeUID As System.Nullable(Of System.Guid)
    ''' <summary>
    ''' CopyFrom does not copy ServiceAnzahl, ServicePreis or ServiceGesamt, and the last two use
    ''' Single, unlike the Decimal of Preis and Gesamt.
    ''' </summary>
    Public Property ServiceAnzahl As Integer
    Public Property ServicePreis As Single
    Public Property ServiceGesamt As Single

    ''' <summary>
    ''' CopyFrom does not copy navigation objects, only key properties, so afterwards these objects
    ''' can disagree with the copied keys.
    ''' </summary>
    Public Overridable Property Gruppen As Gruppen

    Public Overridable Property PrintStyles As PrintStyles

    Public Overridable Property Vorgänge As Vorgänge

    Public Overridable Property Vorgangsartikel As Vorgangsartikel

End Class
