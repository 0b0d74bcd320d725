' Describes a money account as a plain property bag with no logic: its place in an account tree,
' owning business and department, bon numbering settings, thresholds, validity window and terminal
' closing options, several typed with enumerations from the imported namespace.
Imports HumanResourcesEnums

Namespace Cashbook

    Public Class MoneyAccount
        Public Property AccountUID As Guid
        ''' <summary>
        ''' Parent and root links are nullable, unlike BusinessUID and DepartmentUID, which as plain
        ''' Guids hold Guid.Empty until set.
        ''' </summary>
        Public Property ParentAccountUID As Nullable(Of Guid)
        Public Property RootAccountUID As Nullable(Of Guid)
        Public Property BusinessUID As Guid
        Public Property DepartmentUID As Guid
        Public Property GroupUID As Nullable(Of Guid)
        Public Property SymbolUID As Nullable(Of Guid)
        Public Property TypeUID As Nullable(Of Guid)
        Public Property AccountDifferenceMinus As Single
        Public Property AccountDifferencePlus As Single
        Public Property AccountNumber As Integer
        Public Property BalanceAccount As Integer
        Public Property BonNumberAutoCreationEnabled As Integer
        Public Property BonNumberInterval As Integer
        Public Property BonNumberOption As Integer
        Public Property BonNumberPrefix As String
        Public Property BonNumberSuffix As String
        Public Property BookingsPerDay As Integer
        Public Property Color As Integer
        Public Property Dimension As String
        Public Property DocumentsFolder As String
		Public Property FilesPrefix As String
		Public Property FilesSuffix As String
        Public Property MinimumThreshold As Single
        Public Property Name As String
        Public Property Shortname As String
        Public Property TerminalCloseType As GeldkontoAbschlussTypen
        Public Property TerminalEndType As GeldkontoKassensturzTypen
        Public Property TerminalResultType As GeldkontoEndbestandTypen
        Public Property Type As Integer
        ''' <summary>
        ''' Either end of the validity window may be Nothing, leaving that side open.
        ''' </summary>
        Public Property ValidFrom As Nullable(Of Date)
        Public Property ValidUntil As Nullable(Of Date)
        Public Property Visibility As Sichtbarkeitslevel
        Public Property WarningThreshold As Single
        ''' <summary>
        ''' Category fields are copied onto the account; only CategoryUID can mark that no category
        ''' is set.
        ''' </summary>
        Public Property CategoryUID As Nullable(Of Guid)
        Public Property CategoryShortName As String
        Public Property CategoryColor As Integer
    End Class

End Namespace
