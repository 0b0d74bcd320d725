Option Strict On

Namespace RechnungsManager
    ''' <summary>
    ''' Model zur Klasse CUSTOMER
    ''' </summary>
    Public Class Customer

        Public Property Addition1 As String
        Public Property Addition2 As String
        Public Property City As String
        Public Property CompanyName As String
        Public Property Debitor As Integer
        Public Property DepartmentName As String
        ''' <summary>
        ''' Discount is a plain Decimal with no range check here, so any value is stored exactly as
        ''' given.
        ''' </summary>
        Public Property Discount As Decimal
        Public Property Email As String
        Public Property Fax As String

        ''' <summary>
        ''' Eine Notiz die beim Beginn einer Verkaufstransaktion lediglich im Vorgang angezeigt werden 
        ''' soll um auf eventuell vorhandene Besonderheiten bei diesem Kunden auzmerksam zu werden
        ''' </summary>
        ''' <value>Eine Zeile</value>
        ''' <returns>One line</returns>
        ''' <remarks>Die Chance beim holen dieser Information sofort die Chance des Verpatzen von Aufträgen erkennen zu können</remarks>
        Public Property GLNote As String
        ''' <summary>
        ''' Id defaults to 0 and every String property to Nothing until set, so a new Customer has
        ''' no key or text yet.
        ''' </summary>
        Public Property Id As Integer
        Public Property IsCurrent As Boolean
        Public Property IsCustomer As Boolean
        Public Property IsNettoMode As Boolean
        Public Property Note As String
        Public Property Origin As String
        Public Property PartnerName As String
        Public Property PostCode As String
        Public Property PriceScale As Integer
        Public Property SearchName As String
        Public Property ShortName As String
        Public Property Street As String
        Public Property TaxId As String
        Public Property Telefone1 As String
        Public Property Telefone2 As String
        Public Property Telefone3 As String
        Public Property Title As String
        Public Property Website As String

    End Class

End Namespace
