' Applies a given Layout; the call returns nothing.
Imports Models.Common

Namespace Common
    Public Interface IApplyLayoutCommand

        Sub ApplyLayout(layout As Layout)

    End Interface
End Namespace
