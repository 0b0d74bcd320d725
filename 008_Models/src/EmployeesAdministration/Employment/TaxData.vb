' Holds an employment's tax record and turns it into display labels. ValidFrom is kept per month,
' while Confessions and TaxClassAsString build short labels from the nullable tax class and the
' two confession values, using "--" or "?" when there is nothing to show.
Imports HumanResourcesEnums

Namespace EmployeesAdministration.Employment
	Public Class TaxData
		Public Property TaxDataUID As Guid
		Public Property EmploymentUID As Guid

		Private _validFrom As DateTime
		Public Property ValidFrom As DateTime
			Get
				' Both getter and setter reduce the date to the first of its month, so a value on
				' the 17th at 14:30 reads back as the 1st of that month at 00:00.
				Return New DateTime(_validFrom.Year, _validFrom.Month, 1)
			End Get
			Set(value As DateTime)
				_validFrom = New DateTime(value.Year, value.Month, 1)
			End Set
		End Property

		''' <summary>
		''' Nothing and NoConfession both become "--"; any other value shows its enum name.
		''' </summary>
		Private Shared Function ConfessionToString(Confession As HumanResourcesEnums.Confession?) As String
			If Confession.HasValue Then
				Select Case Confession
					Case HumanResourcesEnums.Confession.NoConfession
						Return "--"
					Case Else
						Return Confession.Value.ToString()
				End Select
			Else
				Return "--"
			End If
		End Function

		Public ReadOnly Property Confessions As String
			Get
				If Not TaxClass.HasValue Then Return "--"
				' Classes III, IV and V also show the spouse's confession after a slash, e.g.
				' "--/" plus the spouse's value; other classes show only the employee's.
				Select Case TaxClass
					Case HumanResourcesEnums.TaxClass.III, HumanResourcesEnums.TaxClass.IV, HumanResourcesEnums.TaxClass.V
						Return $"{ConfessionToString(Confession)}/{ConfessionToString(ConfessionSpouse)}"
					Case Else
						Return $"{ConfessionToString(Confession)}"
				End Select
			End Get
		End Property

		Public Property TaxId As String
		Public Property TaxOfficeNumber As String
		Public Property TaxOffice As String
		Public Property TaxClass As TaxClass?

		Public ReadOnly Property TaxClassAsString As String
			Get
				If (TaxClass IsNot Nothing) Then

					' Unknown0 and Unknown7 have empty branches, so they leave the Select and
					' return "?", as an unset tax class does.
					Select Case TaxClass
						Case HumanResourcesEnums.TaxClass.Unknown0
						Case HumanResourcesEnums.TaxClass.Unknown7

						Case HumanResourcesEnums.TaxClass.P
							Return "P"
						Case Else
							Return TaxClass.ToString()
					End Select
				End If
				Return "?"
			End Get
		End Property


		Public Property Confession As HumanResourcesEnums.Confession

		Public Property ConfessionSpouse As HumanResourcesEnums.Confession


		Public Property TaxExemptionChildren As Double

		Public Property TaxExemptionYear As Double

		Public Property TaxExemptionMonth As Double

		Public Property TaxExemptionWeek As Double

		Public Property TaxExemptionDay As Double


		Public Property TaxAdditionalAmountYear As Double

		Public Property TaxAdditionalAmountMonth As Double

		Public Property TaxAdditionalAmountWeek As Double

		Public Property TaxAdditionalAmountDay As Double

	End Class


End Namespace
