Imports System.Linq.Expressions

Namespace CustomerManagement
''' <summary>
''' Defines methods to access warning type data.
''' </summary>
Public Interface IWarningTypesRepository

    ''' <summary>
    ''' No Delete or ClearChanges here. Warning types can only be added, changed and listed.
    ''' </summary>
    Sub Add(ByVal warningType As WarningType)

    Sub MarkAsChanged(ByVal warningType As WarningType)

    Sub SaveChanges()

    Function GetAll() As IEnumerable(Of WarningType)

End Interface
End Namespace
