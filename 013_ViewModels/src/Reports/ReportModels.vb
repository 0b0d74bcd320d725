' Keeps an observable list of report pages for bound views, with at most one page per report id
' when pages are added through the portfolio's Add. Assigning Items replaces the whole list and
' raises one Reset notification. ExportableReport pairs a report id with its filter parameters.
Imports HumanResourcesEnums

Namespace Reports
	Public Class ReportPortfolioPage

		Public Property ReportId As HumanResourcesEnums.Reports
		Public Property Name As String
		Public Property Parameters As IReportFilterResolver
		Public Property SortId As Integer

	End Class

	Public Class ReportPortfolio
		Inherits ObjectModel.ObservableCollection(Of ReportPortfolioPage)

		Public Sub New()
		End Sub

		Public Sub New(source As IEnumerable(Of ReportPortfolioPage))
			MyBase.New(source)
		End Sub

		<Runtime.Serialization.DataMember>
		Public Property Items As IList(Of ReportPortfolioPage)
			Get
				Return MyBase.Items
			End Get
			Set(value As IList(Of ReportPortfolioPage))
				If Not Object.Equals(MyBase.Items, value) Then
					' The pages are copied in, so later changes to the caller's list do not reach
					' this portfolio. The same list instance skips the copy and both notifications.
					Dim pages = value.ToList()
					' Editing the inner list raises no per-item events, so the single Reset below
					' makes bound views reload everything. Duplicate report ids are not checked
					' here.
					MyBase.Items.Clear()
					For Each page In pages
						MyBase.Items.Add(page)
					Next
					OnCollectionChanged(New Specialized.NotifyCollectionChangedEventArgs(Specialized.NotifyCollectionChangedAction.Reset))
					OnPropertyChanged(New ComponentModel.PropertyChangedEventArgs("Items"))
				End If
			End Set
		End Property

		Public ReadOnly Property ContainedReports() As IEnumerable(Of HumanResourcesEnums.Reports)
			Get
				' Builds a new list on each read. For pages with ids A, B, A it yields A, B.
				Return MyBase.Items.Select(Function(s) s.ReportId).Distinct().ToList()
			End Get
		End Property

		Public Overloads Function Add(portfolio As ReportPortfolioPage) As Boolean
			' Nothing and already-present ids return False. Calls made through the base type or
			' its interfaces skip this check.
			If (portfolio IsNot Nothing AndAlso Not ContainedReports.Contains(portfolio.ReportId)) Then
				MyBase.Add(portfolio)
				Return True
			End If
			Return False
		End Function

		Public Overloads Function Remove(portfolio As ReportPortfolioPage) As Boolean
			If (portfolio IsNot Nothing) Then
				Return MyBase.Remove(portfolio)
			End If
			Return False
		End Function

		Public Overloads Sub Clear()
			MyBase.Clear()
		End Sub

	End Class

	Public Class ExportableReport
		Public Property ReportId As HumanResourcesEnums.Reports
		Public Property Parameters As IReportFilterResolver
	End Class

End Namespace
