Imports System.Linq.Expressions

Namespace CustomerManagement

''' <summary>
''' Offers no single-program getter. Programs are only loaded per set of system ids through
''' GetSystemPrograms.
''' </summary>
Public Interface ISystemProgramsRepository

    Sub Add(ByVal program As SystemProgram)

    Sub Delete(ByVal program As SystemProgram)

    Sub DeleteRange(ByVal programs As IEnumerable(Of SystemProgram))

    Sub MarkAsChanged(ByVal program As SystemProgram)

    Sub ClearChanges()

    Sub SaveChanges()

    ''' <summary>
    ''' Gets all programs for systems.
    ''' </summary>
    ''' <param name="systemIds">The system's unique identifiers.</param>
    ''' <returns>Returns the found programs.</returns>
    Function GetSystemPrograms(ByVal systemIds As IEnumerable(Of Guid)) As IEnumerable(Of SystemProgram)

End Interface
End Namespace
