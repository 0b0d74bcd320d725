' Holds billing sources grouped by data-source type and keyed by GUID, plus per-type sets of ids
' marked as used and a list of newly added sources. FillCache clears and reloads the lookups,
' GetSource and GetSources read them, AddUsedId and HasBeenUsedInUpdate track ids, and AddSource
' and GetNewSources collect additions. The constructor creates both dictionaries for every enum
' value.
Imports Models
Imports HumanResources
Imports ViewModels
Imports DynamicInterfaceProxy
Imports LiteDB
Imports HumanResourcesEnums
Imports Lorvator.DataModels.HumanResources

Namespace Settlements

    Friend Class ModelResultsCache

        Private _usedIdsByType As New Dictionary(Of AbrechnungsmodellDatenquellen, HashSet(Of Guid))
        Private _sourcesByType As New Dictionary(Of AbrechnungsmodellDatenquellen, Dictionary(Of Guid, Abrechnungsquellen))
        Private _newSources As New List(Of Abrechnungsquellen)
        Public Sub New()
            For Each type As AbrechnungsmodellDatenquellen In [Enum].GetValues(GetType(AbrechnungsmodellDatenquellen))
                _sourcesByType.Add(type, New Dictionary(Of Guid, Abrechnungsquellen))
                _usedIdsByType.Add(type, New HashSet(Of Guid))
            Next
        End Sub
        ''' <summary>
        ''' Empties only the source lookups, leaving used ids and new sources untouched.
        ''' </summary>
        Public Sub ClearCache()
            For Each k In _sourcesByType.Values
                k.Clear()
            Next
        End Sub

        Public Sub FillCache(sources As IEnumerable(Of Abrechnungsquellen))
            ClearCache()
            For Each source In sources
                ' A repeated QuellUID within one type makes Add throw.
                _sourcesByType(CType(source.QuellenTyp, AbrechnungsmodellDatenquellen)).Add(source.QuellUID, source)
            Next
        End Sub
        Public Function GetSource(type As AbrechnungsmodellDatenquellen, id As Guid) As Abrechnungsquellen
            Dim sources = _sourcesByType(type)
            Dim result As Abrechnungsquellen = Nothing
            ' On a miss TryGetValue leaves result as Nothing, so callers get Nothing instead of an
            ' exception.
            sources.TryGetValue(id, result)
            Return result
        End Function

        Public Function GetSources(type As AbrechnungsmodellDatenquellen) As Dictionary(Of Guid, Abrechnungsquellen)
            ' Returns the cached dictionary itself, so caller edits change the cache.
            Return _sourcesByType(type)
        End Function

        Public Sub AddUsedId(type As AbrechnungsmodellDatenquellen, id As Guid)
            ' Adding an id twice has no effect.
            _usedIdsByType(type).Add(id)
        End Sub
        Public Function HasBeenUsedInUpdate(type As AbrechnungsmodellDatenquellen, id As Guid) As Boolean
            Return _usedIdsByType(type).Contains(id)
        End Function
        Public Sub AddSource(source As Abrechnungsquellen)
            _newSources.Add(source)
        End Sub
        Public Function GetNewSources() As IEnumerable(Of Abrechnungsquellen)
            Return _newSources
        End Function

    End Class

End Namespace
