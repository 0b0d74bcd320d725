' GetTypes takes a TypTypen plus optional getDeleted (False) and exclude (Nothing) arguments, or
' alternatively a list of ids. GetDefaultType returns one Type per TypTypen.
Imports Models.Common
Imports HumanResourcesEnums

Namespace Common
    Public Interface ITypesDataComponent
        ReadOnly Property Types As ITypesRepository
    End Interface

    Public Interface ITypesRepository
        Sub Add(type As Type)
        Sub Delete(type As Type)
        Sub MarkAsChanged(type As Type)

        Function GetTypes(type As TypTypen, Optional getDeleted As Boolean = False, Optional exclude As IEnumerable(Of Guid) = Nothing) As IEnumerable(Of Type)
        Function GetTypes(ids As IEnumerable(Of Guid)) As IEnumerable(Of Type)
        Function GetDefaultType(type As TypTypen) As Type

        Sub ClearChanges()
        Sub SaveChanges()

    End Interface

End Namespace
