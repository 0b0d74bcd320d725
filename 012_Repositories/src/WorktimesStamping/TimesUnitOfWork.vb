' Pairs an employments repository with a stamping repository and saves stamping changes through
' one context created per save. SaveChanges creates a context from the factory, lets the stamping
' repository stage its changes on it, commits once, then clears the pending state. Only the
' stamping repository takes part in save and clear.
Imports Lorvator

Namespace WorktimesStamping

	Public Class TimesUnitOfWork
		Implements Models.WorktimesStamping.ITimesUnitOfWork

#Region "Properties"

		Public ReadOnly Property Employments As Models.Employees.IEmploymentsRepository Implements Models.WorktimesStamping.ITimesUnitOfWork.Employments
			Get
				Return _employment
			End Get
		End Property

		Private _employment As Employees.EmploymentsRepository


		Public ReadOnly Property Stamping As Models.WorktimesStamping.IWorktimesStampingRepository Implements Models.WorktimesStamping.ITimesUnitOfWork.Stamping
			Get
				Return _stamping
			End Get
		End Property

		Private _stamping As WorktimesStampingRepository


		''' <summary>
		''' Kept so each SaveChanges can create a fresh context.
		''' </summary>
		Private _contextFactory As Func(Of DataModels.HumanResources.Entities)

#End Region 'Properties


#Region "Constructor"

		Public Sub New(ByVal contextFactory As Func(Of DataModels.HumanResources.Entities))
			If contextFactory Is Nothing Then
				Throw New ArgumentNullException(NameOf(contextFactory))
			End If

			_contextFactory = contextFactory

			_stamping = New WorktimesStampingRepository(contextFactory)
			_employment = New Employees.EmploymentsRepository(contextFactory)
		End Sub

#End Region 'Constructor


#Region "Methods"


		Public Sub ClearChanges() Implements Models.WorktimesStamping.ITimesUnitOfWork.ClearChanges
			_stamping.ClearChanges()
		End Sub


		Public Sub SaveChanges() Implements Models.WorktimesStamping.ITimesUnitOfWork.SaveChanges
			Using context As DataModels.HumanResources.Entities = _contextFactory.Invoke
				' The connection is opened before staging, so the staging queries and the commit
				' share it.
				context.Database.Connection.Open()

				_stamping.SaveChanges(context)

				context.SaveChanges()

				' Runs only after the commit returns; if context.SaveChanges throws, the pending
				' changes remain.
				ClearChanges()
			End Using
		End Sub


#End Region 'Methods

	End Class

End Namespace
