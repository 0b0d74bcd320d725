' Splits Visibility entries into two Guid sequences, returned as a named tuple of customers and
' parties.
Imports System.Collections.Generic
Imports Models.Common

Namespace Common.Visibilities
    Public Interface IGetVisibilitiesIdsCommand

        Function GetIds(visibilities As IEnumerable(Of Visibility)) As (customers As IEnumerable(Of Guid), parties As IEnumerable(Of Guid))

    End Interface
End Namespace
