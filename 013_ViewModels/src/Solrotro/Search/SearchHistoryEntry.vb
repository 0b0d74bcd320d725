' Records one past search: its text, the result types given with it, and its results, all set once
' by the constructor and exposed as read-only properties.
Imports ViewModels.Solrotro.Commands.Search

Namespace Solrotro.Search

	Public Class SearchHistoryEntry

#Region "Private Variables"

		Private _results As IList(Of SearchResult)
		Private _searchText As String
		Private _types As IEnumerable(Of SearchResultTypes)

#End Region 'Private Variables

#Region "Public Properties"

		Public ReadOnly Property Results As IList(Of SearchResult)
			Get
				Return _results
			End Get
		End Property

		Public ReadOnly Property SearchText As String
			Get
				Return _searchText
			End Get
		End Property

		Public ReadOnly Property Types As IEnumerable(Of SearchResultTypes)
			Get
				Return _types
			End Get
		End Property

#End Region 'Public Properties

#Region "Constructors"

		''' <summary>
		''' Arguments are stored as given, without copying or checks, so later changes to the passed
		''' list show through Results.
		''' </summary>
		Public Sub New(text As String, types As IEnumerable(Of SearchResultTypes), results As IList(Of SearchResult))
			_results = results
			_searchText = text
			_types = types
		End Sub

#End Region 'Constructors

	End Class

End Namespace
