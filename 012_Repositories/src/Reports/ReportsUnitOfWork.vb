' Groups seven repositories behind one reporting interface and builds all of them in the
' constructor from a single context factory. Each property returns the concrete repository typed
' as its model interface. The backing fields are set only in the constructor, so the set of
' repositories is fixed for the life of the object. The class offers no save or clear step of its
' own.
Imports Lorvator

Namespace Reports

	Public Class ReportsUnitOfWork
		Implements Models.Reports.IReportsUnitOfWork

#Region "Properties"

		Public ReadOnly Property Companies As Models.Assignment.ICompaniesRepository Implements Models.Reports.IReportsUnitOfWork.Companies
			Get
				Return _companies
			End Get
		End Property

		''' <summary>
		''' The field keeps the concrete repository type, while the property exposes only the
		''' interface.
		''' </summary>
		Private _companies As Assignments.CompaniesRepository


		Public ReadOnly Property Businesses As Models.Assignment.IBusinessesRepository Implements Models.Reports.IReportsUnitOfWork.Businesses
			Get
				Return _businesses
			End Get
		End Property

		Private _businesses As Assignments.BusinessesRepository


		Public ReadOnly Property Departments As Models.Assignment.IDepartmentsRepository Implements Models.Reports.IReportsUnitOfWork.Departments
			Get
				Return _departments
			End Get
		End Property

		Private _departments As Assignments.DepartmentsRepository


		Public ReadOnly Property Views As Models.Common.IViewsRepository Implements Models.Reports.IReportsUnitOfWork.Views
			Get
				Return _views
			End Get
		End Property

		Private _views As Common.ViewsRepository


		Public ReadOnly Property Settings As Models.Common.ISettingsRepository Implements Models.Reports.IReportsUnitOfWork.Settings
			Get
				Return _settings
			End Get
		End Property

		Private _settings As Common.SettingsRepository


		Public ReadOnly Property Documents As Models.Documents.IAttachmentsRepository Implements Models.Reports.IReportsUnitOfWork.Documents
			Get
				Return _documents
			End Get
		End Property

		Private _documents As Documents.AttachmentsRepository


		Public ReadOnly Property TreeLists As Models.TreeLists.ITreeListRepository Implements Models.Reports.IReportsUnitOfWork.TreeLists
			Get
				Return _treeLists
			End Get
		End Property

		Private _treeLists As TreeLists.TreeListRepository

#End Region 'Properties


#Region "Constructor"

		''' <summary>
		''' Each repository receives the same factory rather than a shared context, so building this
		''' unit of work opens no connection itself.
		''' </summary>
		Public Sub New(ByVal contextFactory As Func(Of DataModels.HumanResources.Entities))
			' A missing factory is rejected here, before any repository is built.
			If contextFactory Is Nothing Then
				Throw New ArgumentNullException(NameOf(contextFactory))
			End If

			_companies = New Assignments.CompaniesRepository(contextFactory)
			_businesses = New Assignments.BusinessesRepository(contextFactory)
			_departments = New Assignments.DepartmentsRepository(contextFactory)
			_views = New Common.ViewsRepository(contextFactory)
			_settings = New Common.SettingsRepository(contextFactory)
			_documents = New Documents.AttachmentsRepository(contextFactory)
			_treeLists = New TreeLists.TreeListRepository(contextFactory)
		End Sub

#End Region 'Constructor

	End Class

End Namespace
