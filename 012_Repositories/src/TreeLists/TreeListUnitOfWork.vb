' Groups the list, item, employment and type repositories behind one shared context factory so
' that lists and their items can be saved together. SaveChanges opens one context, stages list
' changes and then item changes on it, commits both with a single context save, and then clears
' the pending state of both repositories. Only lists and items take part in saving and clearing.
Imports Lorvator.DataModels.HumanResources
Imports Models
Imports Repositories.Feeds
Imports Repositories.Common
Imports Models.TreeLists
Imports Models.Common
Imports Models.Feeds

Namespace TreeLists
    Public Class TreeListUnitOfWork
        Implements ITreeListUnitOfWork

#Region "Fields"

        Private ReadOnly _contextFactory As Func(Of Entities)

        Private ReadOnly _lists As TreeListRepository
        Private ReadOnly _items As TreeListItemRepository
        Private ReadOnly _employments As EmploymentsRepository
        Private ReadOnly _types As TypesRepository

#End Region 'Fields

#Region "Constructors"

        Public Sub New(contextFactory As Func(Of Entities))
            If contextFactory Is Nothing Then Throw New ArgumentNullException("contextFactory")

            _contextFactory = contextFactory

            ' All four repositories get the same factory, so a save can hand its one context to
            ' each of them.
            _lists = New TreeListRepository(contextFactory)
            _items = New TreeListItemRepository(contextFactory)
            _employments = New EmploymentsRepository(contextFactory)
            _types = New TypesRepository(contextFactory)
        End Sub

#End Region 'Constructors

#Region "Properties"

        Public ReadOnly Property Lists As ITreeListRepository Implements ITreeListUnitOfWork.Lists
            Get
                Return _lists
            End Get
        End Property

        Public ReadOnly Property Items As ITreeListItemRepository Implements ITreeListUnitOfWork.Items
            Get
                Return _items
            End Get
        End Property

        Public ReadOnly Property Employments As IEmploymentsRepository Implements ITreeListUnitOfWork.Employments
            Get
                Return _employments
            End Get
        End Property

        Public ReadOnly Property Types As ITypesRepository Implements ITreeListUnitOfWork.Types
            Get
                Return _types
            End Get
        End Property

#End Region 'Properties

#Region "Methods"

        ''' <summary>
        ''' Only the list and item repositories hold pending changes that are cleared here.
        ''' </summary>
        Public Sub ClearChanges() Implements ITreeListUnitOfWork.ClearChanges
            _lists.ClearChanges()
            _items.ClearChanges()
        End Sub

        Public Sub SaveChanges() Implements ITreeListUnitOfWork.SaveChanges
            Using context = _contextFactory.Invoke()
                context.Database.Connection.Open()

                SaveChanges(context)

                context.SaveChanges()
                ClearChanges()
            End Using
        End Sub

        Public Sub SaveChanges(context As Entities)
            ' Lists are staged before items on the same context, so one commit writes both.
            _lists.SaveChanges(context)
            _items.SaveChanges(context)
        End Sub

#End Region 'Methods

    End Class
End Namespace
