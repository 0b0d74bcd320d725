' Plain data classes for wage elements. WageElement defines an element, WageElementAssignment ties
' one to an employment through WageElementId over a validity period, and WageElementPaymentDate
' attaches a payment day to an element through ElementId.
Namespace EmployeesAdministration
	Public Class WageElement
		Public Property Id As Guid
		Public Property Benefits As HumanResourcesEnums.WageElements.EmployeeBenefits
		Public Property Color As Integer
		Public Property InsuranceFees As HumanResourcesEnums.WageElements.InsuranceFees
		Public Property Name As String
		Public Property SortId As Integer
		Public Property Tariffs As HumanResourcesEnums.WageElements.Tariffs
		Public Property Tax As HumanResourcesEnums.WageElements.Tax
		Public Property TaxBase As HumanResourcesEnums.WageElements.TaxBase
		Public Property Visibility As HumanResourcesEnums.Sichtbarkeitslevel
	End Class

	Public Class WageElementAssignment
		Public Property Id As Guid
		Public Property EmploymentId As Guid
		Public Property WageElementId As Guid
		''' <summary>
		''' Name and sort id are carried alongside WageElementId, so an assignment can be displayed
		''' and sorted on its own.
		''' </summary>
		Public Property WageElementName As String
		Public Property WageElementSortId As Integer
		Public Property Amount As Integer
		Public Property Factor As Decimal
		Public Property Figure As Decimal
		Public Property CostFactor As Decimal
		Public Property Costs As Decimal
		Public Property ValidFrom As Date
		Public Property ValidUntil As Date?
	End Class


	Public Class WageElementPaymentDate
		Public Property Id As Guid
		Public Property ElementId As Guid

		''' <summary>
		''' Day and Month are stored as Bytes, so each holds 0 to 255.
		''' </summary>
		Public Property Day As Byte
		Public Property DayOption As HumanResourcesEnums.WageElements.PaymentDayOptions
		Public Property Month As Byte
	End Class
End Namespace
