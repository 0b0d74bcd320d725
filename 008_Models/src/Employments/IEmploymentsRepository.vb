' Declares add, delete and change marking, ClearChanges and SaveChanges for employments.
Namespace Employments
Public Interface IEmploymentsRepository

    Sub Add(ByVal Employment As Employment)
    Sub Delete(ByVal Employment As Employment)
    Sub MarkAsChanged(ByVal Employment As Employment)

    Sub ClearChanges()
    Sub SaveChanges()

End Interface
End Namespace
