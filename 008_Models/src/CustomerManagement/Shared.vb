' Plain data classes for customer lists: projects, contact ways, customer actions and customer
' addresses. Each record has its own GUID, and most carry a sort id. Related states, categories
' and groups are flattened into each record as an optional GUID with a color, name and shortname.
' No class has behaviour.
Namespace CustomerManagement
    Partial Public Class ListProject
        Public Property ProjectUID As Guid
        Public Property Color As Integer
        Public Property Name As String
        Public Property SortId As Integer
    End Class

    Public Class ContactWay
        Public Property ContactWayUID As Guid
        Public Property ContactUID As Guid
        Public Property ContactAddress As String
        Public Property Info As String
        Public Property Note As String
        Public Property SortId As Integer
        Public Property Type As HumanResourcesEnums.KontaktTypen
        ''' <summary>
        ''' Either bound of the validity period may be absent.
        ''' </summary>
        Public Property ValidFrom As DateTime?
        Public Property ValidTo As DateTime?

        ''' <summary>
        ''' With no state the GUID is Nothing, while StateColor keeps the Integer default of 0.
        ''' </summary>
        Public Property StateUID As Guid?
        Public Property StateColor As Integer
        Public Property StateName As String
        Public Property StateShortname As String

    End Class

    Public Class CustomerAction
        Public Property ActionUID As Guid
        Public Property Day As DateTime
        Public Property Name As String

        ''' <summary>
        ''' Category and group each follow the same GUID, color, name and shortname pattern, and
        ''' both GUIDs are optional.
        ''' </summary>
        Public Property CategoryUID As Guid?
        Public Property CategoryColor As Integer
        Public Property CategoryName As String
        Public Property CategoryShortname As String

        Public Property GroupUID As Guid?
        Public Property GroupColor As Integer
        Public Property GroupName As String
        Public Property GroupShortname As String

    End Class

    Public Class CustomerAddress
        Public Property CustomerAddressUID As Guid
        Public Property CategoryUID As Guid?
        Public Property CustomerUID As Guid
        ''' <summary>
        ''' Company, category and group links are optional; the customer link is required.
        ''' </summary>
        Public Property CompanyUID As Guid?
        Public Property GroupUID As Guid?

        Public Property Addition As String
        Public Property City As String
        Public Property Color As Integer
        Public Property Email As String
        Public Property LeaderEmail As String
        Public Property LeaderName As String
        Public Property LeaderTelefone As String
        Public Property Name As String
        Public Property Note As String
        Public Property OpeningTimes As String
        Public Property PostCode As String
        Public Property ServiceTimes As String
        Public Property Shortname As String
        Public Property SortId As Integer
        Public Property Street As String
        Public Property Telefone As String
        Public Property Type As HumanResourcesEnums.KundenAdresstypen
        ''' <summary>
        ''' As with contact ways, either validity bound may be left empty.
        ''' </summary>
        Public Property ValidFrom As DateTime?
        Public Property ValidTo As DateTime?
        Public Property Website As String

    End Class
End Namespace
