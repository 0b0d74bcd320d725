' Describes the grouping and sorting choices for a report, plus a report entry and the bag of
' report settings. A ReportGroup names its group, text and sort fields and carries the
' availabilities that decide where it can be offered. It records at construction whether it is an
' empty "Keine" group. ReportSortFieldCollection returns its sort fields ordered by SortId on each
' read. ReportSettings has no initial values of its own.
Imports HumanResourcesEnums

Namespace Reports
	Public Class ReportGroup
		Sub New(name As String, groupFieldName As String, textFieldName As String, sortFieldName As String, ParamArray availabilities() As GroupAvailability)
			Me.Name = name
			Me.GroupFieldName = groupFieldName
			Me.TextFieldName = textFieldName
			Me.SortFieldName = sortFieldName
			' Evaluated once, from the constructor arguments only; changing the field properties
			' later does not update it. Example: ("", Nothing, " ") formats to " ", giving True,
			' while ("Abteilung", "", "") gives False.
			_IsEmptyGroup = String.IsNullOrWhiteSpace(String.Format("{0}{1}{2}", groupFieldName, textFieldName, sortFieldName))
			' A new group shows its header by default, while PageBreak and Sort keep their type
			' defaults.
			HeaderVisible = True
			' Copies the ParamArray. With no arguments the list is empty, so IsAvailable returns
			' False for every value.
			Me.Availabilities = New List(Of GroupAvailability)(availabilities)
		End Sub
		Public Property Name As String
		Public Property GroupFieldName As String
		Public Property TextFieldName As String
		Public Property SortFieldName As String
		Public Property HeaderVisible As Boolean
		Public Property PageBreak As Boolean
		Public Property Sort As SortOrder
		Public Property Availabilities As IEnumerable(Of GroupAvailability)
		''' <summary>
		''' AnyGroup works as a wildcard: a group created with AnyGroup returns True for any
		''' availability it is asked about.
		''' </summary>
		Public Function IsAvailable(availability As GroupAvailability) As Boolean
			Return Availabilities.Contains(GroupAvailability.AnyGroup) OrElse
				Availabilities.Contains(availability)
		End Function
		Private _IsEmptyGroup As Boolean
		Public ReadOnly Property IsEmptyGroup As Boolean
			Get
				Return _IsEmptyGroup
			End Get
		End Property
		''' <summary>
		''' All three field names are empty, so the result always has IsEmptyGroup True.
		''' </summary>
		Public Shared Function GetEmptyGroup(ParamArray availabilities() As GroupAvailability) As ReportGroup
			Return New ReportGroup("Keine", String.Empty, String.Empty, String.Empty, availabilities)
		End Function
	End Class
	Public Class ReportSortFieldCollection
		Sub New(name As String, ParamArray sortFields() As ReportSortField)
			Me.Name = name
			_sortFields = New List(Of ReportSortField)(sortFields)
		End Sub

		Public Property Name As String
		Private _sortFields As List(Of ReportSortField)
		Public ReadOnly Property SortFields As IEnumerable(Of ReportSortField)
			Get
				' OrderBy is stable, so fields with equal SortId (0 by default) keep their
				' constructor order. For example, ids 2, 0, 0 come back as 0, 0, 2.
				Return _sortFields.OrderBy(Function(s) s.SortId)
			End Get
		End Property
	End Class

	Public Class ReportSortField
		Sub New(fieldName As String, Optional sortId As Integer = 0, Optional sortOrder As SortOrder = SortOrder.Aufsteigend)
			Me.FieldName = fieldName
			Me.SortId = sortId
			Me.SortOrder = sortOrder
		End Sub
		Public Property FieldName As String
		Public Property SortId As Integer
		Public Property SortOrder As SortOrder
	End Class

	Public Class Report
		Public Property ParentId As Integer
		Public Property Id As Integer
		Public Property Name As String

		Public Overrides Function ToString() As String
			' For example, Id 12 with Name "Dienstplan" gives "12 - Dienstplan".
			Return $"{Id} - {Name}"
		End Function
	End Class

	Public Class ReportSettings
		Public Property Companies As IEnumerable(Of Guid)
		Public Property Businesses As IEnumerable(Of Guid)
		Public Property Departments As IEnumerable(Of Guid)

		Public Property FilterTimeSpan As FilterTimeSpans

		Public Property FilterTime As FilterTimeSpanActualities

		Public Property EmploymentCategories As IEnumerable(Of MitarbeiterKategorie)
		Public Property EmploymentStates As IEnumerable(Of Beschäftigungsstatus)

		Public Property ShowBreak As Boolean
		Public Property ShowDeleted As Boolean
		Public Property ShowEndTime As Boolean
		Public Property IsLandScape As Boolean
		Public Property DateSorting As DateFilterTyp

		Public Property PlanStates As IEnumerable(Of PlanStatus)
		Public Property StampStates As IEnumerable(Of ZeitenStatusEinsatz)

		Public Property CorrectionRows As Integer
		Public Property ShowBusinessShort As Boolean
		Public Property ShowWorkplaceShort As Boolean
		Public Property ShowActivityShort As Boolean
		Public Property ShowNote As Boolean

	End Class
End Namespace
