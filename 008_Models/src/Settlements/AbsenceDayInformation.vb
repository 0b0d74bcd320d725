' Value type holding one date, a Double day count and a type Guid.
Namespace Settlements

    Public Structure AbsenceDayInformation
        Public Day As Date
        Public Days As Double
        Public TypeId As Guid
    End Structure

End Namespace
