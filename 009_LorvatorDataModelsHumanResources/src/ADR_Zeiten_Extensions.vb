' Filters ADR_Zeiten queries by dropping rows whose Einsatztyp is AdministrativeBuchung or
' UrlaubsAbgeltungBuchung. Overloads cover a DbSet, a DbQuery, and a DbQuery with a switch that
' skips the filter. Each returns IQueryable, so the condition goes into the database query and
' callers can chain more operators before it runs.
Imports System.Data.Entity
Imports System.Data.Entity.Infrastructure
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Linq.Expressions

Public Module ADR_Zeiten_Extensions
    <System.Runtime.CompilerServices.Extension()>
    Public Function WithoutCorrections(ByVal dbSet As DbSet(Of ADR_Zeiten)) As IQueryable(Of ADR_Zeiten)
        Return (From s In dbSet
            Where Not (s.Einsatztyp = HumanResourcesEnums.ADREinsatztyp.AdministrativeBuchung Or s.Einsatztyp = HumanResourcesEnums.ADREinsatztyp.UrlaubsAbgeltungBuchung))
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function WithoutCorrections(ByVal dbSet As DbQuery(Of ADR_Zeiten)) As IQueryable(Of ADR_Zeiten)
        Return (From s In dbSet
            Where Not (s.Einsatztyp = HumanResourcesEnums.ADREinsatztyp.AdministrativeBuchung Or s.Einsatztyp = HumanResourcesEnums.ADREinsatztyp.UrlaubsAbgeltungBuchung))
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function WithoutCorrections(ByVal dbSet As DbQuery(Of ADR_Zeiten), ByVal disable As Boolean) As IQueryable(Of ADR_Zeiten)
        ' A True flag returns the query unchanged, letting callers turn the filter off by argument
        ' instead of choosing between two call paths.
        If disable Then
            Return dbSet
        Else
            ' The same condition as the other overloads.
            Return (From s In dbSet
            Where Not (s.Einsatztyp = HumanResourcesEnums.ADREinsatztyp.AdministrativeBuchung Or s.Einsatztyp = HumanResourcesEnums.ADREinsatztyp.UrlaubsAbgeltungBuchung))
        End If
    End Function

End Module
