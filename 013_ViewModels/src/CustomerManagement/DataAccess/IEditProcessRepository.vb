' Data access for editing one process: its positions, the process record itself and its Mahnungen
' entries, plus lookup lists and SaveChanges. The entity types come from the imported data-model
' namespace, while the lookups return NameValuePair(Of Guid) pairs or State values.
Imports System.Collections.Generic
Imports Lorvator.DataModels.HumanResources
Imports Models.Common

Namespace CustomerManagement.DataAccess
    Public Interface IEditProcessRepository

        Sub AddPosition(position As Vorgangspositionen)
        Sub DeletePosition(position As Vorgangspositionen)
        Sub MarkChangedPosition(position As Vorgangspositionen)

        Sub AddProcess(process As Vorgänge)
        ''' <summary>
        ''' Gives an Int32 number, which is separate from the Guid used to fetch a process.
        ''' </summary>
        Function GetNextProcessId() As Int32
        ''' <summary>
        ''' Lets callers branch on whether the passed process counts as new.
        ''' </summary>
        Function IsNewProcess(process As Vorgänge) As Boolean
        Sub MarkChangedProcess(process As Vorgänge)

        Sub AddWarning(warning As Mahnungen)
        Sub DeleteWarning(warning As Mahnungen)
        Sub MarkChangedWarning(warning As Mahnungen)

        Function GetCustomerInfo(processId As Guid) As ProcessCustomerInfo
        Function GetGroups() As IEnumerable(Of NameValuePair(Of Guid))
        Function GetProcess(processId As Guid) As Vorgänge
        Function GetProcessPositions(processId As Guid) As IEnumerable(Of Vorgangspositionen)
        Function GetSets(customerId As Guid) As IEnumerable(Of NameValuePair(Of Guid))
        Function GetStates() As IEnumerable(Of State)
        Function GetWarnings(processId As Guid) As IEnumerable(Of Mahnungen)
        Function GetWarningTypes() As IEnumerable(Of NameValuePair(Of Guid))

        Sub SaveChanges()

    End Interface
End Namespace
