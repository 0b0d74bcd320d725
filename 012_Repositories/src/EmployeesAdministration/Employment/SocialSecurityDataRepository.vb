' Collects added, changed and deleted social security records in memory and writes them through an
' Entity Framework context only when SaveChanges runs. Add, MarkAsChanged and Delete fill three
' pending sets, and the private save helpers turn them into tracked updates, key-only deletions
' and inserts. Reads lay the pending local objects over the stored rows, so callers see their
' unsaved edits. ClearChanges discards everything pending, and it runs only after a successful
' commit.
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports Lorvator.DataModels.HumanResources
Imports Models.EmployeesAdministration.Employment
Imports Models

Namespace EmployeesAdministration.Employment

	Public Class SocialSecurityDataRepository : Implements ISocialSecurityDataRepository

		Private _contextFactory As Func(Of Entities)

		''' <summary>
		''' Changed and added records are kept as objects, but deletions keep only the id, because
		''' removing a row needs nothing more than its key.
		''' </summary>
		Private _changed As New HashSet(Of SocialSecurityData)
		Private _deleted As New HashSet(Of Guid)
		Private _added As New HashSet(Of SocialSecurityData)


		Public Sub New(contextFactory As Func(Of Entities))

			If contextFactory Is Nothing Then Throw New ArgumentNullException("contextFactory")

			_contextFactory = contextFactory

		End Sub


		Public Sub Add(SocialSecurityData As SocialSecurityData) Implements ISocialSecurityDataRepository.Add

			If SocialSecurityData IsNot Nothing AndAlso Not _added.Contains(SocialSecurityData) Then _added.Add(SocialSecurityData)

		End Sub

		Public Sub Delete(SocialSecurityData As SocialSecurityData) Implements ISocialSecurityDataRepository.Delete

			If SocialSecurityData IsNot Nothing Then

				' A record that is still only pending as an addition is simply dropped, so nothing
				' reaches the database. Either way it is taken out of the changed set, so no
				' update is tried for a row being deleted.
				If _added.Contains(SocialSecurityData) Then _added.Remove(SocialSecurityData) Else _deleted.Add(SocialSecurityData.SocialSecurityDataUID)
				_changed.Remove(SocialSecurityData)

			End If

		End Sub

		Public Sub MarkAsChanged(SocialSecurityData As SocialSecurityData) Implements ISocialSecurityDataRepository.MarkAsChanged

			If SocialSecurityData IsNot Nothing AndAlso Not _changed.Contains(SocialSecurityData) Then _changed.Add(SocialSecurityData)

		End Sub

		Public Sub ClearChanges() Implements ISocialSecurityDataRepository.ClearChanges

			_added.Clear()
			_changed.Clear()
			_deleted.Clear()

		End Sub

		Public Sub SaveChanges() Implements ISocialSecurityDataRepository.SaveChanges
			Using context = _contextFactory()
				'Wichtig: Öffnen der Datenbankverbindung, um für alle Repositories die gleiche Transaktion zu nutzen
				context.Database.Connection.Open()

				' This only stages the work on the context. The commit on the next line writes it,
				' and ClearChanges runs only if that commit succeeds, so a failed save keeps
				' everything pending for a retry.
				SaveChanges(context)

				context.SaveChanges()
				ClearChanges()
			End Using
		End Sub

		''' <summary>
		''' Lets a caller stage several repositories on one shared context and commit once. This
		''' overload does not clear the pending sets, so the caller must call ClearChanges after the
		''' commit.
		''' </summary>
		Public Sub SaveChanges(context As Entities)

			If _changed.Count > 0 Then SaveChangedSocialSecurityDatas(context)
			If _deleted.Count > 0 Then SaveDeletedSocialSecurityDatas(context)
			If _added.Count > 0 Then SaveNewSocialSecurityDatas(context)

		End Sub

		Private Sub SaveChangedSocialSecurityDatas(context As Entities)

			' The id sequence goes into the query as a list of keys. The matching rows are loaded
			' tracked, so assigning their properties below turns into updates when the context
			' saves.
			Dim changedIDs = _changed.Select(Function(x) x.SocialSecurityDataUID)

			Dim entities = context.ADR_BeschäftigungenSVDatenSet _
				.Where(Function(x) changedIDs.Contains(x.SVUID)) _
				.ToDictionary(Function(x) x.SVUID, Function(x) x)

			Dim entity As ADR_BeschäftigungenSVDaten = Nothing

			For Each t In _changed
				' A changed object with no stored row, for example one deleted elsewhere, is
				' skipped without an error.
				If entities.TryGetValue(t.SocialSecurityDataUID, entity) Then
					entity.BeschäftigungUID = t.EmploymentUID
					entity.GültigAb = t.ValidFrom
					entity.Beitragsgruppe = t.ContributionGroup
					entity.Krankenkasse = t.HealthInsurance
					entity.KrankenkasseBetriebsnummer = t.HealthInsuranceNumber
					entity.Mehrfachbeschäftigt = t.MultipleEmployed
					entity.Personengruppe = t.GroupOfPerson
					entity.RVAufstockung = t.PensionInsuranceIncrease
					entity.Tätigkeitsschlüssel = t.JobRoleCode
				End If
			Next

		End Sub

		Private Sub SaveDeletedSocialSecurityDatas(context As Entities)

			' Stub entities carry only the key. Setting their state to Deleted issues a delete
			' without loading the row first.
			Dim deleteEntites = _deleted.Select(Function(d) New ADR_BeschäftigungenSVDaten With {.SVUID = d})

			For Each t In deleteEntites
				context.Entry(t).State = EntityState.Deleted
			Next

		End Sub

		Private Sub SaveNewSocialSecurityDatas(context As Entities)

			' Each pending object becomes a new row that keeps its own id, so later reads and
			' updates can find it by the same key.
			context.ADR_BeschäftigungenSVDatenSet.AddRange(_added.Select(Function(t) New ADR_BeschäftigungenSVDaten With {
				 .SVUID = t.SocialSecurityDataUID,
				 .BeschäftigungUID = t.EmploymentUID,
				.GültigAb = t.ValidFrom,
				.Beitragsgruppe = t.ContributionGroup,
				 .Krankenkasse = t.HealthInsurance,
				 .KrankenkasseBetriebsnummer = t.HealthInsuranceNumber,
				 .Mehrfachbeschäftigt = t.MultipleEmployed,
				 .Personengruppe = t.GroupOfPerson,
				 .RVAufstockung = t.PensionInsuranceIncrease,
				 .Tätigkeitsschlüssel = t.JobRoleCode
				}))

		End Sub

		Public Function GetSocialSecurityData(socialSecurityDataUID As Guid) As SocialSecurityData Implements ISocialSecurityDataRepository.GetSocialSecurityData

			' Pending local objects win over stored data. An id that is pending deletion returns
			' Nothing without querying the database.
			Dim result = _changed.Union(_added).
				Where(Function(x) x.SocialSecurityDataUID = socialSecurityDataUID).FirstOrDefault

			If result Is Nothing AndAlso Not _deleted.Contains(socialSecurityDataUID) Then

				Using context = _contextFactory().SetAsReadOnly

					result = GetSocialSecurityDatas(context).FirstOrDefault(Function(x) x.SocialSecurityDataUID = socialSecurityDataUID)

				End Using

			End If

			Return result

		End Function

		Public Function GetEmploymentSocialSecurityDatas(employmentUID As Guid) As List(Of SocialSecurityData) Implements ISocialSecurityDataRepository.GetEmploymentSocialSecurityDatas

			Using context = _contextFactory().SetAsReadOnly

				Dim result = _changed.Union(_added).Where(Function(x) x.EmploymentUID = employmentUID)

				' The excluded ids are this employment's pending ids plus every pending deletion.
				' For example, stored rows A and B with A changed and B deleted give just the
				' local A.
				Dim ids = result.Select(Function(x) x.SocialSecurityDataUID).Union(_deleted).ToList

				' Stored rows whose ids have pending local versions or deletions are left out, so the
				' local versions take their place. ToList runs the query first, so the union with local
				' objects happens in memory.
				Return ((From t In GetSocialSecurityDatas(context) Where t.EmploymentUID = employmentUID AndAlso Not ids.Contains(t.SocialSecurityDataUID)).ToList.Union(result)).ToList

			End Using

		End Function

		''' <summary>
		''' Returns an untracked projection as a query, so filters that callers add still run in the
		''' database.
		''' </summary>
		Private Function GetSocialSecurityDatas(context As Entities) As IQueryable(Of SocialSecurityData)

			Return From t In context.ADR_BeschäftigungenSVDatenSet Select New SocialSecurityData With {
				.SocialSecurityDataUID = t.SVUID,
				.EmploymentUID = t.BeschäftigungUID,
				.ValidFrom = t.GültigAb,
				.ContributionGroup = t.Beitragsgruppe,
				.GroupOfPerson = t.Personengruppe,
				.HealthInsurance = t.Krankenkasse,
				.HealthInsuranceNumber = t.KrankenkasseBetriebsnummer,
				.JobRoleCode = t.Tätigkeitsschlüssel,
				.MultipleEmployed = t.Mehrfachbeschäftigt,
				.PensionInsuranceIncrease = t.RVAufstockung}

		End Function

	End Class

End Namespace
