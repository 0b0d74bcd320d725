' Looks up a city name for a five-character postal code by querying twelve entity sets through a
' context made per call, and memoizes non-empty answers in a dictionary shared by every instance.
' The factory given to the constructor yields a fresh context for each lookup, which is disposed
' before the result is cached.
Imports System.Data.Entity
Imports Lorvator.DataModels.HumanResources
Imports ViewModels.Common.Commands

Namespace Common

	Public Class SearchCityByPostCodeCommand
		Implements ISearchCityByPostCodeCommand

		Private _contextFactory As Func(Of Entities)

		Public Sub New(contextFactory As Func(Of Entities))
			If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))

			_contextFactory = contextFactory
		End Sub

		''' <summary>
		''' Shared across all instances; only non-empty results are stored, so a code with no match
		''' is queried again on every call.
		''' </summary>
		Private Shared _cachedResults As New Dictionary(Of String, String)
		Public Async Function SearchCityAsync(postCode As String) As Task(Of String) _
							Implements ISearchCityByPostCodeCommand.SearchCityAsync

			' Input that is not exactly five characters, such as "1234", returns an empty string
			' without touching the cache or database.
			If String.IsNullOrWhiteSpace(postCode) OrElse postCode.Length <> 5 Then Return String.Empty

			Dim result As String = Nothing
			If _cachedResults.TryGetValue(postCode, result) Then Return result

			Using ctx = _contextFactory()
				ctx.SetAsReadOnly()
				ctx.Database.Connection.Open()

				' Union merges the Ort values of all twelve sets; FirstOrDefaultAsync yields one
				' of them, or Nothing when no row matches. With no ordering, which city wins among
				' several matches is not fixed.
				result = Await ctx.LebenslaufStationenSet.
								Where(Function(x) x.PLZ = postCode).
								Select(Function(x) x.Ort).
								Union(ctx.ADRSet.
									Where(Function(x) x.PLZ = postCode).
									Select(Function(x) x.Ort)).
								Union(ctx.LocationsSet.
									Where(Function(x) x.PLZ = postCode).
									Select(Function(x) x.Ort)).
								Union(ctx.FSTSet.
									Where(Function(x) x.Plz = postCode).
									Select(Function(x) x.Ort)).
								Union(ctx.FST_BetriebeSet.
									Where(Function(x) x.PLZ = postCode).
									Select(Function(x) x.Ort)).
								Union(ctx.FST_FirmenSet.
									Where(Function(x) x.PLZ = postCode).
									Select(Function(x) x.Ort)).
								Union(ctx.FST_OrganisationenSet.
									Where(Function(x) x.PLZ = postCode).
									Select(Function(x) x.Ort)).
								Union(ctx.AnsprechpartnerSet.
									Where(Function(x) x.PLZ = postCode).
									Select(Function(x) x.Ort)).
								Union(ctx.KundenSet.
									Where(Function(x) x.PLZ = postCode).
									Select(Function(x) x.Ort)).
								Union(ctx.KundenbetriebeSet.
									Where(Function(x) x.PLZ = postCode).
									Select(Function(x) x.Ort)).
								Union(ctx.KundenfirmenSet.
									Where(Function(x) x.PLZ = postCode).
									Select(Function(x) x.Ort)).
								Union(ctx.TermineSet.
									Where(Function(x) x.PLZ = postCode).
									Select(Function(x) x.Ort)).
								Distinct().
								FirstOrDefaultAsync()
			End Using

			' ContainsKey keeps Add from throwing if another call cached this code in the
			' meantime.
			If Not String.IsNullOrWhiteSpace(result) AndAlso Not _cachedResults.ContainsKey(postCode) Then
				_cachedResults.Add(postCode, result)
			End If

			Return result
		End Function

	End Class

End Namespace
