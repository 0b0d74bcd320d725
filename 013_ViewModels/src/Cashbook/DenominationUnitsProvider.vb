' Supplies a fixed set of cash denominations for counting: fifteen units ascending from 0.01 to
' 500, each starting with an Amount of zero. The interface method always hands back the German
' set, whatever the culture. Every call builds brand-new unit objects with freshly generated
' UnitUIDs. So the same denomination gets a different UnitUID on each call, and only Value stays
' the same between calls.
Imports Models.Cashbook

Namespace Cashbook
    ''' <inheritdoc />
    Public Class DenominationUnitsProvider
        Implements ICultureDenominationUnitsProvider
        ''' <summary>
        ''' No culture lookup happens here, so every caller receives the same fifteen values
        ''' regardless of system settings.
        ''' </summary>
        Public Function GetDenominationUnits() As IEnumerable(Of DenominationUnit) Implements ICultureDenominationUnitsProvider.GetDenominationUnits
            Return GetGermanUnits()
        End Function


        ''' <summary>
        ''' Values are listed from the smallest coin, 0.01, up to the largest note, 500, and callers
        ''' enumerating the result get them in that order. Amount is set to 0 on each unit, so a
        ''' count made from this list starts out empty.
        ''' </summary>
        Private Function GetGermanUnits() As IEnumerable(Of DenominationUnit)
            ' A new array and new objects are created on every call, so callers can change Amount
            ' on the returned units without affecting units returned by any later call. Because
            ' Guid.NewGuid runs per unit, a UnitUID saved from one call will not match the
            ' corresponding unit from another call.
            Return {
                    New DenominationUnit() With {
                        .Amount = 0,
                        .UnitUID = Guid.NewGuid(),
                        .Value = 0.01D
                        },
                    New DenominationUnit() With {
                        .Amount = 0,
                        .UnitUID = Guid.NewGuid(),
                        .Value = 0.02D
                        },
                    New DenominationUnit() With {
                        .Amount = 0,
                        .UnitUID = Guid.NewGuid(),
                        .Value = 0.05D
                        },
                    New DenominationUnit() With {
                        .Amount = 0,
                        .UnitUID = Guid.NewGuid(),
                        .Value = 0.1D
                        },
                    New DenominationUnit() With {
                        .Amount = 0,
                        .UnitUID = Guid.NewGuid(),
                        .Value = 0.2D
                        },
                    New DenominationUnit() With {
                        .Amount = 0,
                        .UnitUID = Guid.NewGuid(),
                        .Value = 0.5D
                        },
                    New DenominationUnit() With {
                        .Amount = 0,
                        .UnitUID = Guid.NewGuid(),
                        .Value = 1
                        },
                    New DenominationUnit() With {
                        .Amount = 0,
                        .UnitUID = Guid.NewGuid(),
                        .Value = 2
                        },
                    New DenominationUnit() With {
                        .Amount = 0,
                        .UnitUID = Guid.NewGuid(),
                        .Value = 5
                        },
                    New DenominationUnit() With {
                        .Amount = 0,
                        .UnitUID = Guid.NewGuid(),
                        .Value = 10
                        },
                    New DenominationUnit() With {
                        .Amount = 0,
                        .UnitUID = Guid.NewGuid(),
                        .Value = 20
                        },
                    New DenominationUnit() With {
                        .Amount = 0,
                        .UnitUID = Guid.NewGuid(),
                        .Value = 50
                        },
                    New DenominationUnit() With {
                        .Amount = 0,
                        .UnitUID = Guid.NewGuid(),
                        .Value = 100
                        },
                    New DenominationUnit() With {
                        .Amount = 0,
                        .UnitUID = Guid.NewGuid(),
                        .Value = 200
                        },
                    New DenominationUnit() With {
                        .Amount = 0,
                        .UnitUID = Guid.NewGuid(),
                        .Value = 500
                        }
            }
        End Function
    End Class
End Namespace
