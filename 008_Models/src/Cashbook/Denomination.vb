' Plain data holder for one denomination entry of a money account on a given day, tied to a side
' terminal and its change amount.
Namespace Cashbook

    Public Class Denomination

#Region "Properties"

        Public Property DenominationUID As Guid 'UID	
        Public Property MoneyAccountUID As Guid
        Public Property [Day] As DateTime
        Public Property SideTerminalUID As Guid
        Public Property SideTerminalChange As Decimal
        Public Property SideTerminalName As String
        ''' <summary>
        ''' Nothing when no employment is linked; setting it does not update EmployeeNickname.
        ''' </summary>
        Public Property EmploymentUID As Guid?
        Public Property EmployeeNickname As String

#End Region

    End Class
End Namespace
