' Holds one matching rule: money account, target cost center, factor and name, plus an operator
' paired with category, group and account-number values.
Namespace Cashbook
Public Class Matching

    Public Property Id As Guid

    Public Property MoneyAccountId As Guid

    Public Property TargetCostCenterId As Guid

    Public Property Factor As Single

    Public Property Name As String

    Public Property CategoryOperator As HumanResourcesEnums.Cashbook.Matchings.LinkFieldOperators

    ''' <summary>
    ''' Nullable Guid, so the category can stay unset.
    ''' </summary>
    Public Property AccountCategoryId As Guid?

    Public Property GroupOperator As HumanResourcesEnums.Cashbook.Matchings.LinkFieldOperators

    Public Property AccountGroupId As Guid?

    Public Property AccountOperator As HumanResourcesEnums.Cashbook.Matchings.AccountOperators

    Public Property Accountnumber1 As Integer

    Public Property Accountnumber2 As Integer


End Class
End Namespace
