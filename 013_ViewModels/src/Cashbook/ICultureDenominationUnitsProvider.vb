' Supplies a sequence of DenominationUnit items without any input; the cashbook factory hands out
' this provider.
Imports System.Collections.Generic
Imports Models.Cashbook

Namespace Cashbook
    Public Interface ICultureDenominationUnitsProvider

        Function GetDenominationUnits() As IEnumerable(Of DenominationUnit)

    End Interface
End Namespace
