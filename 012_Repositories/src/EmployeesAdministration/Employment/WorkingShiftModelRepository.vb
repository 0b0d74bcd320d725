Imports System.Data.Entity
Imports System.Linq.Expressions
Imports HumanResourcesEnums
Imports Lorvator.DataModels.HumanResources
Imports Models
Imports WorkingShiftModel = Models.EmployeesAdministration.Employment.WorkingShiftModel

Namespace EmployeesAdministration.Employment
    ''' <summary>
    ''' The shift models of an employment (ADR_Sollschichtenmodelle), each naming the company's
    ''' default shift model it follows with its title, absence default and working time basis.
    ''' Pending adds, changes and deletes are written by SaveChanges.
    ''' </summary>
    <RepositoryComponent>
    Public Class WorkingShiftModelRepository
        Inherits RowsRepositoryBase(Of WorkingShiftModel, ADR_Sollschichtenmodelle)
        Implements IWorkingShiftModelRepository

        Public Sub New(contextFactory As Func(Of Entities))
            MyBase.New(contextFactory)
        End Sub

        ''' <summary>
        ''' Forwards to the base implementation so that the IWorkingShiftModelRepository member maps
        ''' onto it; Delete, MarkAsChanged, ClearChanges and SaveChanges below do the same.
        ''' </summary>
        Public Overrides Sub Add(workingShiftModel As WorkingShiftModel) Implements IWorkingShiftModelRepository.Add
            MyBase.Add(workingShiftModel)
        End Sub

        Public Overrides Sub Delete(workingShiftModel As WorkingShiftModel) Implements IWorkingShiftModelRepository.Delete
            MyBase.Delete(workingShiftModel)
        End Sub

        Public Overrides Sub MarkAsChanged(workingShiftModel As WorkingShiftModel) Implements IWorkingShiftModelRepository.MarkAsChanged
            MyBase.MarkAsChanged(workingShiftModel)
        End Sub

        Public Overrides Sub ClearChanges() Implements IWorkingShiftModelRepository.ClearChanges
            MyBase.ClearChanges()
        End Sub

        ''' <summary>
        ''' Matches the key in both the database and the local items. The result is Nothing when
        ''' neither a stored, unpending row nor a pending item has it.
        ''' </summary>
        Public Function GetWorkingShiftModel(workingShiftModelUID As Guid) As WorkingShiftModel Implements IWorkingShiftModelRepository.GetWorkingShiftModel
            Return GetWorkingShiftModels(Function(x) x.MitarbeitersollschichtenmodellUID = workingShiftModelUID, Function(x) x.WorkingShiftModelUID = workingShiftModelUID).FirstOrDefault()
        End Function

        ''' <summary>
        ''' Selects all shift models of the employment. Stored rows come first, followed by changed
        ''' and added items with the same EmploymentUID.
        ''' </summary>
        Public Function GetEmploymentWorkingShiftModels(employmentUID As Guid) As List(Of WorkingShiftModel) Implements IWorkingShiftModelRepository.GetEmploymentWorkingShiftModels
            Return GetWorkingShiftModels(Function(x) x.BeschäftigungUID = employmentUID, Function(x) x.EmploymentUID = employmentUID)
        End Function

        ''' <summary>
        ''' The stored shift models that the filter keeps, the pending ones in place of their rows,
        ''' and the added ones that localQuery keeps.
        ''' </summary>
        Private Function GetWorkingShiftModels(filter As Linq.Expressions.Expression(Of Func(Of ADR_Sollschichtenmodelle, Boolean)), localQuery As Func(Of WorkingShiftModel, Boolean)) As List(Of WorkingShiftModel)
            ' Pending keys exclude their stored rows from the query. The local items are appended
            ' instead.
            Dim pending = GetPendingKeys()
            Using context = _contextFactory()
                context.SetAsReadOnly()
                ' The filter is an expression, so it runs in SQL; localQuery is a delegate and
                ' runs in memory. From with DefaultIfEmpty is a left join. Fehlvorgabe and
                ' Stundenbasis are cast to Integer? so that a row without a company shift model
                ' yields null rather than failing to materialise. The enum names are built only
                ' after ToList, in memory, since Enum.ToString cannot run in SQL. Example: no
                ' matching FST row gives Nothing for the title, absence text and basis text.
                Dim result = (From x In context.ADR_SollschichtenmodelleSet.Where(filter)
                              Where Not pending.Contains(x.MitarbeitersollschichtenmodellUID)
                              From d In context.FST_SollschichtenmodelleSet.Where(Function(d) d.SollschichtenmodellUID = x.SollschichtenmodellUID).DefaultIfEmpty()
                              Select x, d.Bezeichnung, absence = CType(d.Fehlvorgabe, Integer?), basis = CType(d.Stundenbasis, Integer?)).ToList().
                              Select(Function(r) New WorkingShiftModel With {
                                  .WorkingShiftModelUID = r.x.MitarbeitersollschichtenmodellUID, .DefaultWorkingShiftModelUID = r.x.SollschichtenmodellUID,
                                  .EmploymentUID = r.x.BeschäftigungUID, .ValidFrom = r.x.GültigAb, .ValidUntil = r.x.GültigBis,
                                  .BalanceStart = r.x.StartSaldo, .BalanceEnd = r.x.EndSaldo, .DefaultWorkingShiftModelTitle = r.Bezeichnung,
                                  .DefaultWorkingShiftModelDefaultAbsenceType = If(r.absence Is Nothing, Nothing, CType(r.absence.Value, SollschichtenmodellFehlvorgabeEnum).ToString()),
                                  .DefaultWorkingShiftModelDefaultWorkingTimeType = If(r.basis Is Nothing, Nothing, CType(r.basis.Value, SollschichtenmodellSollzeitenbasisEnum).ToString())}).ToList()
                ' Appended after the database read, unfiltered by it. Local items keep their own
                ' title and enum texts.
                result.AddRange(_changed.Concat(_added).Where(localQuery))
                Return result
            End Using
        End Function

        Public Overrides Sub SaveChanges() Implements IWorkingShiftModelRepository.SaveChanges
            MyBase.SaveChanges()
        End Sub

        ''' <summary>
        ''' Tells the base class which DbSet holds the shift model rows.
        ''' </summary>
        Protected Overrides Function GetRows(context As Entities) As DbSet(Of ADR_Sollschichtenmodelle)
            Return context.ADR_SollschichtenmodelleSet
        End Function

        ''' <summary>
        ''' This key and the row key below must give the same Guid for an item and its row.
        ''' WorkingShiftModelUID pairs with MitarbeitersollschichtenmodellUID.
        ''' </summary>
        Protected Overrides Function GetKey(item As WorkingShiftModel) As Guid
            Return item.WorkingShiftModelUID
        End Function

        Protected Overrides Function GetKey(row As ADR_Sollschichtenmodelle) As Guid
            Return row.MitarbeitersollschichtenmodellUID
        End Function

        ''' <summary>
        ''' Returned as an expression so that keys.Contains becomes an IN list in SQL.
        ''' </summary>
        Protected Overrides Function HasKeyIn(keys As List(Of Guid)) As Expression(Of Func(Of ADR_Sollschichtenmodelle, Boolean))
            Return Function(x) keys.Contains(x.MitarbeitersollschichtenmodellUID)
        End Function

        ''' <summary>
        ''' Only the key is set here; CopyTo writes the other columns.
        ''' </summary>
        Protected Overrides Function NewRow(item As WorkingShiftModel) As ADR_Sollschichtenmodelle
            Return New ADR_Sollschichtenmodelle With {.MitarbeitersollschichtenmodellUID = item.WorkingShiftModelUID}
        End Function

        ''' <summary>
        ''' Writes only the six columns of the employment's own row. The title and the absence and
        ''' working time texts come from the company shift model and are never stored. The key is
        ''' left unchanged.
        ''' </summary>
        Protected Overrides Sub CopyTo(model As WorkingShiftModel, row As ADR_Sollschichtenmodelle)
            row.SollschichtenmodellUID = model.DefaultWorkingShiftModelUID
            row.BeschäftigungUID = model.EmploymentUID
            row.GültigAb = model.ValidFrom
            row.GültigBis = model.ValidUntil
            row.StartSaldo = model.BalanceStart
            row.EndSaldo = model.BalanceEnd
        End Sub
    End Class
End Namespace
