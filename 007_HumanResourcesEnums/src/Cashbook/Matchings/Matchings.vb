' Comparison operators for matching: AccountOperators covers ordering and ranges,
' LinkFieldOperators only equality, and both use zero to mean no restriction.
Namespace Cashbook.Matchings

    Public Enum AccountOperators
        None = 0
        Equals = 1
        EqualsNot = 2
        GreaterThan = 3
        GreaterThanOrEquals = 4
        SmallerThan = 5
        SmallerThanOrEquals = 6
        Between = 7
        ''' <summary>
        ''' Aliases reuse existing values, so each alias and its target are indistinguishable at run
        ''' time.
        ''' </summary>
        NotEquals = EqualsNot
        GreaterThanOrEqual = GreaterThanOrEquals
        LessThan = SmallerThan
        LessThanOrEqual = SmallerThanOrEquals
        NoRestriction = None
    End Enum

    Public Enum LinkFieldOperators
        None = 0
        Equals = 1
        EqualsNot = 2
        [Is] = Equals
        [IsNot] = EqualsNot
        NoRestriction = None
    End Enum

End Namespace
