Imports Lorvator

Namespace Reports.Settlements

	''' <summary>
	''' Groups the repositories for work-proof settlements. The class is named WorkProofUnitOfWork
	''' while its interface is IWorkingProofUnitOfWork, so search for both names. It offers no save
	''' method of its own.
	''' </summary>
	Public Class WorkProofUnitOfWork
		Implements Models.Reports.Settlements.IWorkingProofUnitOfWork

#Region "Properties"

		''' <summary>
		''' Exposes seven repositories for work-proof settlement reports through the interface the
		''' class implements. The constructor builds every repository from one context factory and
		''' stores each in a private field typed as the concrete repository class. Each read-only
		''' property returns its field as the matching interface, so callers reach only interface
		''' members. Because each getter returns its stored field, repeated reads give back the
		''' repository instance created at construction.
		''' </summary>
		Public ReadOnly Property Worktimes As Models.Employees.IWorktimesRepository Implements Models.Reports.Settlements.IWorkingProofUnitOfWork.Worktimes
			Get
				Return _worktimes
			End Get
		End Property

		''' <summary>
		''' Declared as the concrete class, not the interface; the property's return type widens it,
		''' so this class must implement Models.Employees.IWorktimesRepository for the Return to
		''' compile.
		''' </summary>
		Private _worktimes As Employees.WorktimesRepository


		Public ReadOnly Property Absences As Models.Employees.IAbsencesRepository Implements Models.Reports.Settlements.IWorkingProofUnitOfWork.Absences
			Get
				Return _absences
			End Get
		End Property

		Private _absences As Employees.AbsencesRepository


		Public ReadOnly Property Employments As Models.Employees.IEmploymentsRepository Implements Models.Reports.Settlements.IWorkingProofUnitOfWork.Employments
			Get
				Return _employments
			End Get
		End Property

		Private _employments As Employees.EmploymentsRepository


		Public ReadOnly Property ModelResults As Models.Settlements.IModelResultsRepository Implements Models.Reports.Settlements.IWorkingProofUnitOfWork.ModelResults
			Get
				Return _modelResults
			End Get
		End Property

		Private _modelResults As Repositories.Settlements.ModelResultsRepository


		Public ReadOnly Property Holidays As Models.Common.IHolidaysRepository Implements Models.Reports.Settlements.IWorkingProofUnitOfWork.Holidays
			Get
				Return _holidays
			End Get
		End Property

		Private _holidays As Common.HolidaysRepository

		''' <summary>
		''' Batches and SettlementModels follow the same field-and-getter pattern as the properties
		''' above, with their fields typed in Repositories.Settlements.
		''' </summary>
		Public ReadOnly Property Batches As Models.Settlements.IBatchesRepository Implements Models.Reports.Settlements.IWorkingProofUnitOfWork.Batches
			Get
				Return _batches
			End Get
		End Property

		Private _batches As Repositories.Settlements.BatchesRepository

		Public ReadOnly Property SettlementModels As Models.Settlements.ISettlementModelsRepository Implements Models.Reports.Settlements.IWorkingProofUnitOfWork.SettlementModels
			Get
				Return _settlementModels
			End Get
		End Property

		Private _settlementModels As Repositories.Settlements.SettlementModelsRepository

#End Region 'Properties


#Region "Constructor"

		''' <summary>
		''' A null factory throws before any repository is created. Every repository gets the same
		''' factory and no shared context. The factory is not stored here.
		''' </summary>
		Public Sub New(ByVal contextFactory As Func(Of DataModels.HumanResources.Entities))
			If contextFactory Is Nothing Then
				Throw New ArgumentNullException(NameOf(contextFactory))
			End If

			' No repository here is passed into another; each constructor call takes only the
			' factory.
			_worktimes = New Employees.WorktimesRepository(contextFactory)
			_absences = New Employees.AbsencesRepository(contextFactory)
			_employments = New Employees.EmploymentsRepository(contextFactory)
			_modelResults = New Repositories.Settlements.ModelResultsRepository(contextFactory)
			_holidays = New Common.HolidaysRepository(contextFactory)
			_batches = New Repositories.Settlements.BatchesRepository(contextFactory)
			' If any repository constructor throws, New fails as a whole, so no caller gets an
			' instance with some properties still Nothing.
			_settlementModels = New Repositories.Settlements.SettlementModelsRepository(contextFactory)
		End Sub

#End Region 'Constructor

	End Class

End Namespace
