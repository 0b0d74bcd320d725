' Mutable contract record with auto-implemented properties and no logic or validation of its own.
' Identifying Guids, amounts, deadline and validity dates and enum-typed settings sit beside the
' name, short name and icon of the contract's state and type, so a single object carries what is
' needed to show it.
Namespace CustomerManagement
Public Class Contract

  ''' <summary>
  ''' Nullable Guid links may be Nothing, meaning no linked record; ContractUID, CreatorUID and
  ''' CustomerUID are plain Guids and default to Guid.Empty.
  ''' </summary>
  Public Property BatchContractUID As System.Nullable(Of System.Guid)
  Public Property BankConnectionUID As System.Nullable(Of System.Guid)
  Public Property ContractUID As System.Guid
  Public Property CreatorUID As System.Guid
  Public Property CustomerAddressUID As System.Nullable(Of System.Guid)
  Public Property CustomerCompanyUID As System.Nullable(Of System.Guid)
  Public Property CustomerUID As System.Guid
  Public Property LorvatorAccountUID As System.Nullable(Of System.Guid)
  Public Property ParentContractUID As System.Nullable(Of System.Guid)
  Public Property RootContractUID As System.Nullable(Of System.Guid)
  ''' <summary>
  ''' Amounts are Single, so they are binary floating point and may not hold exact decimal cents.
  ''' </summary>
  Public Property AmountBrutto As Single
  Public Property AmountNetto As Single
  Public Property AmountTax As Single
  Public Property BookingType As HumanResourcesEnums.VertragBuchungsarten
  Public Property CreatedAt As Date
  Public Property Creditor As String
  Public Property DeadlineDay As Integer
  Public Property DeadlineMonth As Integer
  Public Property Debitor As String
  Public Property Id As Integer
  Public Property IdPrefix As String
  Public Property IdSuffix As String
  Public Property IncludedRemoteSupport As Single
  Public Property IncludedTelefoneSupport As Single
  Public Property IntervalType As HumanResourcesEnums.VertragsIntervalle
  Public Property IsDeleted As Boolean
  Public Property Name As String
  Public Property NeedsBill As Boolean
  Public Property PaymentType As HumanResourcesEnums.VertragsZahlungsTypen
  Public Property SalesAccount As Integer
  Public Property SentAt As Date
  Public Property SortId As Integer
  Public Property Usage1 As String
  Public Property Usage2 As String
  Public Property ValidFrom As Date
  ''' <summary>
  ''' ValidTo is nullable while ValidFrom is not, so Nothing here means no end date is set.
  ''' </summary>
  Public Property ValidTo As System.Nullable(Of Date)
  Public Property StateUID As System.Nullable(Of System.Guid)
  ''' <summary>
  ''' Icons are raw byte arrays and stay Nothing when no image is assigned.
  ''' </summary>
  Public Property StateIcon As Byte()
  Public Property StateName As String
  Public Property StateShortname As String
  Public Property TypeUID As System.Nullable(Of System.Guid)
  Public Property TypeIcon As Byte()
  Public Property TypeName As String
  Public Property TypeShortname As String

End Class
End Namespace
