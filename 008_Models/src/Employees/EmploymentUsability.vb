Namespace Employees

	''' <summary>
	''' Immutable once built. The default value of this structure has DayOfWeek Sunday and both From
	''' and Until Nothing.
	''' </summary>
	Public Structure EmploymentUsabilityDayInformation

#Region "Properties"

		Public ReadOnly Property DayOfWeek As DayOfWeek
		Public ReadOnly Property From As TimeSpan?
		Public ReadOnly Property Until As TimeSpan?

#End Region

#Region "Constructors"

		Public Sub New(dayOfWeek As DayOfWeek, from As TimeSpan?, until As TimeSpan?)
			' Read-only auto properties can only be set through their backing fields, and only in
			' a constructor.
			Me._DayOfWeek = dayOfWeek
			Me._From = from
			Me._Until = until

		End Sub

		''' <summary>
		''' A whole day, with no From and Until hours.
		''' </summary>
		Public Sub New(dayOfWeek As DayOfWeek)
			Me.New(dayOfWeek, Nothing, Nothing)
		End Sub

#End Region

	End Structure

	Public Class EmploymentUsability

#Region "Properties"

		''' <summary>
		''' Gets or sets the employment UID.
		''' </summary>
		''' <value>
		''' The employment UID.
		''' </value>
		Public Property EmploymentUID As Guid
		''' <summary>
		''' Gets or sets the business UID.
		''' </summary>
		''' <value>
		''' The business UID.
		''' </value>
		Public Property BusinessUID As Guid
		''' <summary>
		''' Gets or sets the department UID.
		''' </summary>
		''' <value>
		''' The department UID.
		''' </value>
		Public Property DepartmentUID As Guid
		''' <summary>
		''' Gets or sets the workplace UID.
		''' </summary>
		''' <value>
		''' The workplace UID.
		''' </value>
		Public Property WorkplaceUID As Guid
		''' <summary>
		''' Gets or sets the activity UID.
		''' </summary>
		''' <value>
		''' The activity UID.
		''' </value>
		Public Property ActivityUID As Guid
		''' <summary>
		''' Gets or sets the valid from.
		''' </summary>
		''' <value>
		''' The valid from.
		''' </value>
		Public Property ValidFrom As Date?
		''' <summary>
		''' Gets or sets the valid until.
		''' </summary>
		''' <value>
		''' The valid until.
		''' </value>
		Public Property ValidUntil As Date?
		''' <summary>
		''' Gets or sets the days.
		''' </summary>
		''' <value>
		''' The days.
		''' </value>
		Public Property Days As ICollection(Of EmploymentUsabilityDayInformation)

#End Region

#Region "Constructors"

		Public Sub New()
			' Days starts as an empty list so callers can add entries at once. Nothing here stops
			' two entries for the same weekday.
			Days = New List(Of EmploymentUsabilityDayInformation)

		End Sub

#End Region

	End Class

End Namespace
