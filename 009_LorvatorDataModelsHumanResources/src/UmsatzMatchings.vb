' Decides whether one turnover record satisfies a ZeitraumUmsätzeMatching rule. IsMatchingOk is
' the entry point. It first requires the rule's BestandId to equal the given stock id, then chains
' eleven per-dimension checks with AndAlso, so the first failing dimension ends the evaluation.
' Each per-dimension function applies the same pattern to its own pair of bound fields and its own
' operator field. A dimension with neither bound set accepts anything, a missing record value
' fails, and otherwise the operator chooses a one-bound comparison or a two-bound range test. The
' functions share no state and can be called in any order.
Imports HumanResourcesEnums

Public Module UmsatzMatchings

    ''' <summary>
    ''' Tests a record's cost center id against the KostenstelleId1/KostenstelleId2 bounds using
    ''' KostenstelleOperator. The same structure is repeated for every other dimension below, so a
    ''' change to the rule logic here has to be mirrored in each of them to keep the dimensions
    ''' consistent.
    ''' </summary>
    Public Function IsCostCenterOk(ByVal matching As ZeitraumUmsätzeMatching, ByVal value As Int32?) As Boolean

        ' Both bounds unset means the rule does not filter on cost center, so any value passes,
        ' including Nothing.
        If matching.KostenstelleId1 Is Nothing AndAlso matching.KostenstelleId2 Is Nothing Then Return True
        ' Reached only when at least one bound is set. A record without a cost center can then
        ' never satisfy the rule, whatever the operator.
        If value Is Nothing Then Return False

        ' The operator field is converted to UmsatzMatchingOperatoren. A value that matches none
        ' of the cases below skips the Select and ends at the final Return True.
        Select Case CType(matching.KostenstelleOperator, UmsatzMatchingOperatoren)
            Case UmsatzMatchingOperatoren.Equals
                ' Single-bound operators compare only against KostenstelleId1. If just
                ' KostenstelleId2 is set, the bound falls back to -1, so Equals then holds only
                ' for a value of -1, and GreaterThan holds for any value of 0 or more.
                Return value.Value = If(matching.KostenstelleId1, -1)
            Case UmsatzMatchingOperatoren.NotEquals
                Return value.Value <> If(matching.KostenstelleId1, -1)
            Case UmsatzMatchingOperatoren.GreaterThan
                Return value.Value > If(matching.KostenstelleId1, -1)
            Case UmsatzMatchingOperatoren.GreaterThanOrEqual
                Return value.Value >= If(matching.KostenstelleId1, -1)
            Case UmsatzMatchingOperatoren.LessThan
                Return value.Value < If(matching.KostenstelleId1, -1)
            Case UmsatzMatchingOperatoren.LessThanOrEqual
                Return value.Value <= If(matching.KostenstelleId1, -1)
            Case UmsatzMatchingOperatoren.Inside
                ' Exclusive range: with bounds 5 and 9, a value of 7 passes while 5 and 9 fail. A
                ' missing bound again becomes -1, so with KostenstelleId2 unset only values
                ' strictly between KostenstelleId1 and -1 pass.
                Return value.Value > If(matching.KostenstelleId1, -1) AndAlso value.Value < If(matching.KostenstelleId2, -1)
            Case UmsatzMatchingOperatoren.InsideInclusive
                ' Inclusive range: with bounds 5 and 9, the values 5, 7 and 9 all pass, while 4
                ' and 10 fail. If the lower bound exceeds the upper one, no value can pass.
                Return value.Value >= If(matching.KostenstelleId1, -1) AndAlso value.Value <= If(matching.KostenstelleId2, -1)
        End Select

        ' Fallback for an operator outside the handled cases: the dimension is treated as
        ' satisfied rather than rejected.
        Return True

    End Function

    ''' <summary>
    ''' Same rule as IsCostCenterOk, applied to the waiter id using BedienerId1, BedienerId2 and
    ''' BedienerOperator.
    ''' </summary>
    Public Function IsWaiterOk(ByVal matching As ZeitraumUmsätzeMatching, ByVal value As Int32?) As Boolean

        If matching.BedienerId1 Is Nothing AndAlso matching.BedienerId2 Is Nothing Then Return True
        If value Is Nothing Then Return False

        Select Case CType(matching.BedienerOperator, UmsatzMatchingOperatoren)
            Case UmsatzMatchingOperatoren.Equals
                Return value.Value = If(matching.BedienerId1, -1)
            Case UmsatzMatchingOperatoren.NotEquals
                Return value.Value <> If(matching.BedienerId1, -1)
            Case UmsatzMatchingOperatoren.GreaterThan
                Return value.Value > If(matching.BedienerId1, -1)
            Case UmsatzMatchingOperatoren.GreaterThanOrEqual
                Return value.Value >= If(matching.BedienerId1, -1)
            Case UmsatzMatchingOperatoren.LessThan
                Return value.Value < If(matching.BedienerId1, -1)
            Case UmsatzMatchingOperatoren.LessThanOrEqual
                Return value.Value <= If(matching.BedienerId1, -1)
            Case UmsatzMatchingOperatoren.Inside
                ' Range test on BedienerId1 and BedienerId2. Bounds of 3 and 3 under Inside accept
                ' nothing, since no value is both above and below 3.
                Return value.Value > If(matching.BedienerId1, -1) AndAlso value.Value < If(matching.BedienerId2, -1)
            Case UmsatzMatchingOperatoren.InsideInclusive
                Return value.Value >= If(matching.BedienerId1, -1) AndAlso value.Value <= If(matching.BedienerId2, -1)
        End Select

        Return True

    End Function

    ''' <summary>
    ''' Table check built on TischId1, TischId2 and TischOperator. It follows the cost center
    ''' pattern step for step, including the -1 fallback for an unset bound.
    ''' </summary>
    Public Function IsTishOk(ByVal matching As ZeitraumUmsätzeMatching, ByVal value As Int32?) As Boolean

        If matching.TischId1 Is Nothing AndAlso matching.TischId2 Is Nothing Then Return True
        If value Is Nothing Then Return False

        Select Case CType(matching.TischOperator, UmsatzMatchingOperatoren)
            Case UmsatzMatchingOperatoren.Equals
                Return value.Value = If(matching.TischId1, -1)
            Case UmsatzMatchingOperatoren.NotEquals
                Return value.Value <> If(matching.TischId1, -1)
            Case UmsatzMatchingOperatoren.GreaterThan
                Return value.Value > If(matching.TischId1, -1)
            Case UmsatzMatchingOperatoren.GreaterThanOrEqual
                Return value.Value >= If(matching.TischId1, -1)
            Case UmsatzMatchingOperatoren.LessThan
                Return value.Value < If(matching.TischId1, -1)
            Case UmsatzMatchingOperatoren.LessThanOrEqual
                Return value.Value <= If(matching.TischId1, -1)
            Case UmsatzMatchingOperatoren.Inside
                Return value.Value > If(matching.TischId1, -1) AndAlso value.Value < If(matching.TischId2, -1)
            Case UmsatzMatchingOperatoren.InsideInclusive
                ' With TischId1 = 10 and TischId2 = 12, tables 10, 11 and 12 pass here, while
                ' Inside would accept only 11.
                Return value.Value >= If(matching.TischId1, -1) AndAlso value.Value <= If(matching.TischId2, -1)
        End Select

        Return True

    End Function

    ''' <summary>
    ''' Terminal check driven by KassenId1, KassenId2 and KassenOperator. An unset pair of bounds
    ''' accepts every terminal, and an unrecognized operator accepts every non-null one.
    ''' </summary>
    Public Function IsTerminalOk(ByVal matching As ZeitraumUmsätzeMatching, ByVal value As Int32?) As Boolean

        If matching.KassenId1 Is Nothing AndAlso matching.KassenId2 Is Nothing Then Return True
        If value Is Nothing Then Return False

        Select Case CType(matching.KassenOperator, UmsatzMatchingOperatoren)
            Case UmsatzMatchingOperatoren.Equals
                Return value.Value = If(matching.KassenId1, -1)
            Case UmsatzMatchingOperatoren.NotEquals
                Return value.Value <> If(matching.KassenId1, -1)
            Case UmsatzMatchingOperatoren.GreaterThan
                Return value.Value > If(matching.KassenId1, -1)
            Case UmsatzMatchingOperatoren.GreaterThanOrEqual
                Return value.Value >= If(matching.KassenId1, -1)
            Case UmsatzMatchingOperatoren.LessThan
                Return value.Value < If(matching.KassenId1, -1)
            Case UmsatzMatchingOperatoren.LessThanOrEqual
                Return value.Value <= If(matching.KassenId1, -1)
            Case UmsatzMatchingOperatoren.Inside
                Return value.Value > If(matching.KassenId1, -1) AndAlso value.Value < If(matching.KassenId2, -1)
            Case UmsatzMatchingOperatoren.InsideInclusive
                Return value.Value >= If(matching.KassenId1, -1) AndAlso value.Value <= If(matching.KassenId2, -1)
        End Select

        Return True

    End Function

    ''' <summary>
    ''' Room check over RaumId1, RaumId2 and RaumOperator, identical in structure to the other
    ''' dimension checks.
    ''' </summary>
    Public Function IsRoomOk(ByVal matching As ZeitraumUmsätzeMatching, ByVal value As Int32?) As Boolean

        If matching.RaumId1 Is Nothing AndAlso matching.RaumId2 Is Nothing Then Return True
        If value Is Nothing Then Return False

        Select Case CType(matching.RaumOperator, UmsatzMatchingOperatoren)
            Case UmsatzMatchingOperatoren.Equals
                Return value.Value = If(matching.RaumId1, -1)
            Case UmsatzMatchingOperatoren.NotEquals
                Return value.Value <> If(matching.RaumId1, -1)
            Case UmsatzMatchingOperatoren.GreaterThan
                Return value.Value > If(matching.RaumId1, -1)
            Case UmsatzMatchingOperatoren.GreaterThanOrEqual
                Return value.Value >= If(matching.RaumId1, -1)
            Case UmsatzMatchingOperatoren.LessThan
                Return value.Value < If(matching.RaumId1, -1)
            Case UmsatzMatchingOperatoren.LessThanOrEqual
                Return value.Value <= If(matching.RaumId1, -1)
            Case UmsatzMatchingOperatoren.Inside
                Return value.Value > If(matching.RaumId1, -1) AndAlso value.Value < If(matching.RaumId2, -1)
            Case UmsatzMatchingOperatoren.InsideInclusive
                Return value.Value >= If(matching.RaumId1, -1) AndAlso value.Value <= If(matching.RaumId2, -1)
        End Select

        Return True

    End Function

    ''' <summary>
    ''' Article check over ArtikelId1, ArtikelId2 and ArtikelOperator. Ids are compared numerically,
    ''' so range operators select a contiguous block of article ids; for example, InsideInclusive
    ''' with 100 and 199 accepts ids 100 through 199.
    ''' </summary>
    Public Function IsArticleOk(ByVal matching As ZeitraumUmsätzeMatching, ByVal value As Int32?) As Boolean

        If matching.ArtikelId1 Is Nothing AndAlso matching.ArtikelId2 Is Nothing Then Return True
        If value Is Nothing Then Return False

        Select Case CType(matching.ArtikelOperator, UmsatzMatchingOperatoren)
            Case UmsatzMatchingOperatoren.Equals
                Return value.Value = If(matching.ArtikelId1, -1)
            Case UmsatzMatchingOperatoren.NotEquals
                Return value.Value <> If(matching.ArtikelId1, -1)
            Case UmsatzMatchingOperatoren.GreaterThan
                Return value.Value > If(matching.ArtikelId1, -1)
            Case UmsatzMatchingOperatoren.GreaterThanOrEqual
                Return value.Value >= If(matching.ArtikelId1, -1)
            Case UmsatzMatchingOperatoren.LessThan
                Return value.Value < If(matching.ArtikelId1, -1)
            Case UmsatzMatchingOperatoren.LessThanOrEqual
                Return value.Value <= If(matching.ArtikelId1, -1)
            Case UmsatzMatchingOperatoren.Inside
                Return value.Value > If(matching.ArtikelId1, -1) AndAlso value.Value < If(matching.ArtikelId2, -1)
            Case UmsatzMatchingOperatoren.InsideInclusive
                Return value.Value >= If(matching.ArtikelId1, -1) AndAlso value.Value <= If(matching.ArtikelId2, -1)
        End Select

        Return True

    End Function

    ''' <summary>
    ''' Article group check over WarengruppeId1, WarengruppeId2 and WarengruppeOperator.
    ''' IsMatchingOk passes the record's articleGroupId here.
    ''' </summary>
    Public Function IsArticleGroup(ByVal matching As ZeitraumUmsätzeMatching, ByVal value As Int32?) As Boolean

        If matching.WarengruppeId1 Is Nothing AndAlso matching.WarengruppeId2 Is Nothing Then Return True
        If value Is Nothing Then Return False

        Select Case CType(matching.WarengruppeOperator, UmsatzMatchingOperatoren)
            Case UmsatzMatchingOperatoren.Equals
                Return value.Value = If(matching.WarengruppeId1, -1)
            Case UmsatzMatchingOperatoren.NotEquals
                Return value.Value <> If(matching.WarengruppeId1, -1)
            Case UmsatzMatchingOperatoren.GreaterThan
                Return value.Value > If(matching.WarengruppeId1, -1)
            Case UmsatzMatchingOperatoren.GreaterThanOrEqual
                Return value.Value >= If(matching.WarengruppeId1, -1)
            Case UmsatzMatchingOperatoren.LessThan
                Return value.Value < If(matching.WarengruppeId1, -1)
            Case UmsatzMatchingOperatoren.LessThanOrEqual
                Return value.Value <= If(matching.WarengruppeId1, -1)
            Case UmsatzMatchingOperatoren.Inside
                Return value.Value > If(matching.WarengruppeId1, -1) AndAlso value.Value < If(matching.WarengruppeId2, -1)
            Case UmsatzMatchingOperatoren.InsideInclusive
                Return value.Value >= If(matching.WarengruppeId1, -1) AndAlso value.Value <= If(matching.WarengruppeId2, -1)
        End Select

        Return True

    End Function

    ''' <summary>
    ''' Main group check over HauptgruppeId1, HauptgruppeId2 and HauptgruppeOperator.
    ''' </summary>
    Public Function IsMainGroupOk(ByVal matching As ZeitraumUmsätzeMatching, ByVal value As Int32?) As Boolean

        If matching.HauptgruppeId1 Is Nothing AndAlso matching.HauptgruppeId2 Is Nothing Then Return True
        If value Is Nothing Then Return False

        Select Case CType(matching.HauptgruppeOperator, UmsatzMatchingOperatoren)
            Case UmsatzMatchingOperatoren.Equals
                Return value.Value = If(matching.HauptgruppeId1, -1)
            Case UmsatzMatchingOperatoren.NotEquals
                Return value.Value <> If(matching.HauptgruppeId1, -1)
            Case UmsatzMatchingOperatoren.GreaterThan
                ' GreaterThan with HauptgruppeId1 = 4 accepts 5 and above but rejects 4 itself.
                ' GreaterThanOrEqual below also accepts 4.
                Return value.Value > If(matching.HauptgruppeId1, -1)
            Case UmsatzMatchingOperatoren.GreaterThanOrEqual
                Return value.Value >= If(matching.HauptgruppeId1, -1)
            Case UmsatzMatchingOperatoren.LessThan
                Return value.Value < If(matching.HauptgruppeId1, -1)
            Case UmsatzMatchingOperatoren.LessThanOrEqual
                Return value.Value <= If(matching.HauptgruppeId1, -1)
            Case UmsatzMatchingOperatoren.Inside
                Return value.Value > If(matching.HauptgruppeId1, -1) AndAlso value.Value < If(matching.HauptgruppeId2, -1)
            Case UmsatzMatchingOperatoren.InsideInclusive
                Return value.Value >= If(matching.HauptgruppeId1, -1) AndAlso value.Value <= If(matching.HauptgruppeId2, -1)
        End Select

        Return True

    End Function

    ''' <summary>
    ''' Category check over KategorieId1, KategorieId2 and KategorieOperator, with the same null and
    ''' fallback rules as the other dimensions.
    ''' </summary>
    Public Function IsCategoryOk(ByVal matching As ZeitraumUmsätzeMatching, ByVal value As Int32?) As Boolean

        If matching.KategorieId1 Is Nothing AndAlso matching.KategorieId2 Is Nothing Then Return True
        If value Is Nothing Then Return False

        Select Case CType(matching.KategorieOperator, UmsatzMatchingOperatoren)
            Case UmsatzMatchingOperatoren.Equals
                Return value.Value = If(matching.KategorieId1, -1)
            Case UmsatzMatchingOperatoren.NotEquals
                Return value.Value <> If(matching.KategorieId1, -1)
            Case UmsatzMatchingOperatoren.GreaterThan
                Return value.Value > If(matching.KategorieId1, -1)
            Case UmsatzMatchingOperatoren.GreaterThanOrEqual
                Return value.Value >= If(matching.KategorieId1, -1)
            Case UmsatzMatchingOperatoren.LessThan
                Return value.Value < If(matching.KategorieId1, -1)
            Case UmsatzMatchingOperatoren.LessThanOrEqual
                Return value.Value <= If(matching.KategorieId1, -1)
            Case UmsatzMatchingOperatoren.Inside
                Return value.Value > If(matching.KategorieId1, -1) AndAlso value.Value < If(matching.KategorieId2, -1)
            Case UmsatzMatchingOperatoren.InsideInclusive
                Return value.Value >= If(matching.KategorieId1, -1) AndAlso value.Value <= If(matching.KategorieId2, -1)
        End Select

        Return True

    End Function

    ''' <summary>
    ''' Check over ProtelKontoId1, ProtelKontoId2 and ProtelKontoOperator. IsMatchingOk supplies
    ''' protelAccountId as the value.
    ''' </summary>
    Public Function IsProtelOk(ByVal matching As ZeitraumUmsätzeMatching, ByVal value As Int32?) As Boolean

        If matching.ProtelKontoId1 Is Nothing AndAlso matching.ProtelKontoId2 Is Nothing Then Return True
        If value Is Nothing Then Return False

        Select Case CType(matching.ProtelKontoOperator, UmsatzMatchingOperatoren)
            Case UmsatzMatchingOperatoren.Equals
                Return value.Value = If(matching.ProtelKontoId1, -1)
            Case UmsatzMatchingOperatoren.NotEquals
                ' NotEquals with ProtelKontoId1 = 8 accepts every non-null value except 8.
                Return value.Value <> If(matching.ProtelKontoId1, -1)
            Case UmsatzMatchingOperatoren.GreaterThan
                Return value.Value > If(matching.ProtelKontoId1, -1)
            Case UmsatzMatchingOperatoren.GreaterThanOrEqual
                Return value.Value >= If(matching.ProtelKontoId1, -1)
            Case UmsatzMatchingOperatoren.LessThan
                Return value.Value < If(matching.ProtelKontoId1, -1)
            Case UmsatzMatchingOperatoren.LessThanOrEqual
                Return value.Value <= If(matching.ProtelKontoId1, -1)
            Case UmsatzMatchingOperatoren.Inside
                Return value.Value > If(matching.ProtelKontoId1, -1) AndAlso value.Value < If(matching.ProtelKontoId2, -1)
            Case UmsatzMatchingOperatoren.InsideInclusive
                Return value.Value >= If(matching.ProtelKontoId1, -1) AndAlso value.Value <= If(matching.ProtelKontoId2, -1)
        End Select

        Return True

    End Function

    ''' <summary>
    ''' Payment check over ZahlwegId1, ZahlwegId2 and ZahlwegOperator; this is the last dimension
    ''' IsMatchingOk evaluates.
    ''' </summary>
    Public Function IsPaymentOk(ByVal matching As ZeitraumUmsätzeMatching, ByVal value As Int32?) As Boolean

        If matching.ZahlwegId1 Is Nothing AndAlso matching.ZahlwegId2 Is Nothing Then Return True
        If value Is Nothing Then Return False

        Select Case CType(matching.ZahlwegOperator, UmsatzMatchingOperatoren)
            Case UmsatzMatchingOperatoren.Equals
                Return value.Value = If(matching.ZahlwegId1, -1)
            Case UmsatzMatchingOperatoren.NotEquals
                Return value.Value <> If(matching.ZahlwegId1, -1)
            Case UmsatzMatchingOperatoren.GreaterThan
                Return value.Value > If(matching.ZahlwegId1, -1)
            Case UmsatzMatchingOperatoren.GreaterThanOrEqual
                Return value.Value >= If(matching.ZahlwegId1, -1)
            Case UmsatzMatchingOperatoren.LessThan
                Return value.Value < If(matching.ZahlwegId1, -1)
            Case UmsatzMatchingOperatoren.LessThanOrEqual
                Return value.Value <= If(matching.ZahlwegId1, -1)
            Case UmsatzMatchingOperatoren.Inside
                Return value.Value > If(matching.ZahlwegId1, -1) AndAlso value.Value < If(matching.ZahlwegId2, -1)
            Case UmsatzMatchingOperatoren.InsideInclusive
                Return value.Value >= If(matching.ZahlwegId1, -1) AndAlso value.Value <= If(matching.ZahlwegId2, -1)
        End Select

        Return True

    End Function

    ''' <summary>
    ''' Evaluates one rule against one record's identifiers. stockId is not nullable and has no
    ''' operator, so it must equal BestandId exactly. Each remaining argument is handed to the check
    ''' for its dimension, and a Nothing argument fails that check only when the rule constrains
    ''' that dimension.
    ''' </summary>
    Public Function IsMatchingOk(ByVal matching As ZeitraumUmsätzeMatching, ByVal stockId As Int32, ByVal costcenterId As Int32?, ByVal waiterId As Int32?, ByVal tishId As Int32?, ByVal terminalId As Int32?, ByVal roomId As Int32?, ByVal articleId As Int32?, ByVal articleGroupId As Int32?, ByVal mainGroupId As Int32?, ByVal categoryId As Int32?, ByVal protelAccountId As Int32?, ByVal paymentId As Int32?) As Boolean

        ' A stock mismatch rejects the record immediately, before any dimension check runs.
        If matching.BestandId <> stockId Then Return False

        ' AndAlso short-circuits left to right, so once, for example, the waiter check fails, the
        ' table through payment checks are skipped. The checks have no side effects, so their
        ' order affects only how much work is done, not the result.
        Return IsCostCenterOk(matching, costcenterId) AndAlso IsWaiterOk(matching, waiterId) AndAlso IsTishOk(matching, tishId) AndAlso IsTerminalOk(matching, terminalId) AndAlso IsRoomOk(matching, roomId) AndAlso IsArticleOk(matching, articleId) AndAlso IsArticleGroup(matching, articleGroupId) AndAlso IsMainGroupOk(matching, mainGroupId) AndAlso IsCategoryOk(matching, categoryId) AndAlso IsProtelOk(matching, protelAccountId) AndAlso IsPaymentOk(matching, paymentId)

    End Function

End Module
