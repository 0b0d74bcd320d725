' Gives the number of correction rows as a plain Integer; the type sets no range.
Namespace Reports
Public Interface ICorrectionRowsResolver

    ReadOnly Property CorrectionRows As Integer

End Interface
End Namespace
