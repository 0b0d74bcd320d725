' Buffers protocol additions, edits and deletions in memory and merges them with database rows on
' every read, so callers see their pending changes before anything is saved. All reads go through
' one private query that turns protocol rows into Protocol objects with writer details.
' Afterwards, titles for appointment and agenda-item links are filled in. Saving applies updates,
' then deletions, then inserts to one context. The parameterless SaveChanges clears the pending
' lists only after that context has saved. ClearChanges throws pending work away without touching
' the database.
Imports LiteDB
Imports Models
Imports Models.Common
Imports Lorvator.DataModels.HumanResources
Imports DynamicInterfaceProxy
Imports HumanResourcesEnums


Namespace Common
	<RepositoryComponent>
	Public Class ProtocolsRepository
		Implements IProtocolsRepository, IDataComponent

		''' <summary>
		''' Invoked once per operation; each resulting context lives only inside a Using block.
		''' </summary>
		Private _contextFactory As Func(Of Entities)
		
		''' <summary>
		''' Existing protocols whose edits are pending, matched through List.Contains.
		''' </summary>
		Private _changedProtocols As New List(Of Protocol)
		''' <summary>
		''' Only ids are kept, because deletion needs nothing but the key to find the row.
		''' </summary>
		Private _deletedProtocols As New List(Of Guid)
		''' <summary>
		''' Protocols created since the last save that have no database row yet.
		''' </summary>
		Private _newProtocols As New List(Of Protocol)
		
		Public Sub New(contextFactory As Func(Of Entities))
			If contextFactory Is Nothing Then Throw New ArgumentNullException(NameOf(contextFactory))

			_contextFactory = contextFactory
		End Sub


		''' <summary>
		''' Null and already queued protocols are ignored, so repeated calls insert one row.
		''' </summary>
		Public Sub Add(protocol As Protocol) Implements IProtocolsRepository.Add
			If protocol IsNot Nothing AndAlso Not _newProtocols.Contains(protocol) Then
				_newProtocols.Add(protocol)
			End If
		End Sub


		''' <summary>
		''' A protocol that is still only queued as new is dropped from that queue, because no row
		''' exists to delete. Either way its pending edits are discarded.
		''' </summary>
		Public Sub Delete(protocol As Protocol) Implements IProtocolsRepository.Delete
			If protocol Is Nothing Then Return

			If _newProtocols.Contains(protocol) Then
				_newProtocols.Remove(protocol)
			Else
				_deletedProtocols.Add(protocol.ProtocolUID)
			End If
			_changedProtocols.Remove(protocol)
		End Sub


		''' <summary>
		''' Marking a new protocol is harmless: SaveChangedProtocols skips new ones, and they are
		''' inserted with their current values.
		''' </summary>
		Public Sub MarkAsChanged(protocol As Protocol) Implements IProtocolsRepository.MarkAsChanged
			If protocol IsNot Nothing AndAlso Not _changedProtocols.Contains(protocol) Then
				_changedProtocols.Add(protocol)
			End If
		End Sub


		Public Function GetProtocol(id As Guid) As Protocol Implements IProtocolsRepository.GetProtocol
			Dim protocol As Protocol

			' A pending deletion hides the protocol even if an in-memory copy still exists.
			If _deletedProtocols.Contains(id) Then Return Nothing

			' Pending objects are searched first, so an unsaved edit wins over the stored row.
			protocol = _changedProtocols.Union(_newProtocols).Where(Function(x) x.ProtocolUID = id).FirstOrDefault()

			If protocol Is Nothing Then
				Using Context As Entities = _contextFactory.Invoke()
					protocol = GetProtocols(Context).FirstOrDefault(Function(x) x.ProtocolUID = id)
					' Link names are filled only for protocols read from the database.
					If protocol IsNot Nothing Then FillProtocolInfos(Context, {protocol})
				End Using
			End If

			Return protocol
		End Function


		Public Function GetProtocols(linkType As HumanResourcesEnums.ProtokollLinkTypen, linkUID As Guid) As IEnumerable(Of Protocol) Implements IProtocolsRepository.GetProtocols
			Return GetProtocols(linkType, {linkUID})
		End Function


		Public Function GetProtocols(linkTypes As IEnumerable(Of HumanResourcesEnums.ProtokollLinkTypen), linkUIDs As IEnumerable(Of Guid), Optional writerId As Guid? = Nothing) As IEnumerable(Of Protocol) Implements IProtocolsRepository.GetProtocols
			' Missing or empty filters return an empty result without opening a context.
			If linkUIDs Is Nothing OrElse Not linkUIDs.Any() Then Return {}
			If linkTypes Is Nothing OrElse Not linkTypes.Any() Then Return {}

			Using Context As Entities = _contextFactory.Invoke()
				Dim ProtocolList As List(Of Protocol)
				Dim Protocols As IEnumerable(Of Protocol)
				Dim filterByWriter As Boolean = writerId IsNot Nothing
				' Enum values become integers so the query can compare them with the stored link
				' type.
				Dim linkTypesArray As Integer() = linkTypes.Cast(Of Integer)().ToArray()
				Dim updatedProtocolsIds As IEnumerable(Of Guid)

				Context.SetAsReadOnly()
				' Opening the connection explicitly keeps one connection for this query and the
				' title lookups until the context is disposed.
				Context.Database.Connection.Open()

				' Rows for these ids are skipped in the database read, because the in-memory
				' version, or its deletion, must win.
				updatedProtocolsIds = _changedProtocols.Select(Function(x As Protocol) x.ProtocolUID).Union(_deletedProtocols)

				ProtocolList = GetProtocols(Context).Where(Function(x) linkTypesArray.Contains(x.LinkType) AndAlso linkUIDs.Contains(x.LinkUID) AndAlso (Not filterByWriter OrElse (filterByWriter AndAlso x.WriterUID = writerId)) AndAlso Not updatedProtocolsIds.Contains(x.ProtocolUID)).ToList()
				' Example: if protocol A was edited in memory, row A is excluded above and the
				' edited object enters through the changed list. The caller sees A once, with the
				' edit.
				Protocols = _newProtocols.Union(ProtocolList).Union(_changedProtocols).Where(Function(x As Protocol) linkUIDs.Contains(x.LinkUID) AndAlso (Not filterByWriter OrElse (filterByWriter AndAlso x.WriterUID = writerId)) AndAlso Not _deletedProtocols.Contains(x.ProtocolUID)).Distinct()
				FillProtocolInfos(Context, Protocols)

				' The sequence is deferred, but it is built from in-memory lists only. Enumerating
				' it after the context is disposed re-applies the filter to the pending lists as
				' they are at that moment.
				Return Protocols
			End Using
		End Function


		''' <summary>
		''' Same merge as the multi-type overload, with a single link type.
		''' </summary>
		Public Function GetProtocols(linkType As HumanResourcesEnums.ProtokollLinkTypen, linkUIDs As IEnumerable(Of Guid), Optional writerId As Guid? = Nothing) As IEnumerable(Of Protocol) Implements IProtocolsRepository.GetProtocols
			If linkUIDs Is Nothing OrElse Not linkUIDs.Any() Then Return {}

			Using Context As Entities = _contextFactory.Invoke()
				Dim ProtocolList As List(Of Protocol)
				Dim Protocols As IEnumerable(Of Protocol)
				Dim filterByWriter As Boolean = writerId IsNot Nothing
				Dim updatedProtocolsIds As IEnumerable(Of Guid)

				Context.SetAsReadOnly()
				Context.Database.Connection.Open()

				updatedProtocolsIds = _changedProtocols.Select(Function(x As Protocol) x.ProtocolUID).Union(_deletedProtocols)

				ProtocolList = GetProtocols(Context).Where(Function(x) CType(x.LinkType, Integer) = linkType AndAlso linkUIDs.Contains(x.LinkUID) AndAlso (Not filterByWriter OrElse (filterByWriter AndAlso x.WriterUID = writerId)) AndAlso Not updatedProtocolsIds.Contains(x.ProtocolUID)).ToList()
				Protocols = _newProtocols.Union(ProtocolList).Union(_changedProtocols).Where(Function(x As Protocol) linkUIDs.Contains(x.LinkUID) AndAlso (Not filterByWriter OrElse (filterByWriter AndAlso x.WriterUID = writerId)) AndAlso Not _deletedProtocols.Contains(x.ProtocolUID)).Distinct()
				FillProtocolInfos(Context, Protocols)

				Return Protocols
			End Using
		End Function


		''' <summary>
		''' Collects link ids by link type, fetches their titles in two queries, and writes them to
		''' LinkName. Other link types keep their LinkName.
		''' </summary>
		Private Sub FillProtocolInfos(context As Entities, protocols As IEnumerable(Of Protocol))
			If context Is Nothing OrElse protocols Is Nothing Then Return
			
			Dim visitIds As New List(Of Guid)
			Dim visitTopIds As New List(Of Guid)

			For Each protocol As Protocol In protocols
				Select Case protocol.LinkType
					Case HumanResourcesEnums.ProtokollLinkTypen.Termin
						visitIds.Add(protocol.LinkUID)
					Case HumanResourcesEnums.ProtokollLinkTypen.TerminTop
						visitTopIds.Add(protocol.LinkUID)
				End Select
			Next


			Dim visitInfos As System.Collections.Generic.Dictionary(Of Guid, String) = (From x In context.TermineSet
																						Where visitIds.Contains(x.TerminUID)
																						Select x.TerminUID, x.Titel
																						).ToDictionary(Function(key) key.TerminUID, Function(v) v.Titel)

			Dim visitTopInfos As System.Collections.Generic.Dictionary(Of Guid, String) = (From x In context.TerminTopsSet
																						   Where visitTopIds.Contains(x.TerminTopUID)
																						   Select x.TerminTopUID, x.Titel
																						   ).ToDictionary(Function(key) key.TerminTopUID, Function(v) v.Titel)

			For Each protocol As Protocol In protocols
				Select Case protocol.LinkType
					Case HumanResourcesEnums.ProtokollLinkTypen.Termin
						' The property is passed ByRef, so a missing title sets LinkName to
						' Nothing.
						visitInfos.TryGetValue(protocol.LinkUID, protocol.LinkName)
					Case HumanResourcesEnums.ProtokollLinkTypen.TerminTop
						visitTopInfos.TryGetValue(protocol.LinkUID, protocol.LinkName)
				End Select
			Next
		End Sub


		''' <summary>
		''' Returns a composable query that is not executed here. Writer fields stay Nothing when
		''' there is no writer id or no matching employment.
		''' </summary>
		Private Function GetProtocols(context As Entities) As IQueryable(Of Protocol)
			Dim employments = From x In context.ADR_BeschäftigungenSet
							  Join employment In context.ADRSet On x.MitarbeiterUID Equals employment.MitarbeiterUID
							  Select x.BeschäftigungUID, employment

			Return From x In context.ProtokolleSet
				   Let writer = If(x.VerfasserUID.HasValue, employments.FirstOrDefault(Function(s) s.BeschäftigungUID = x.VerfasserUID.Value).employment, Nothing)
				   Select New Protocol() With {
					   .CreatedAt = x.ErstelltAm,
					   .CreatorUID = x.ErstellerUID,
					   .LinkType = x.LinkTyp,
					   .LinkUID = x.LinkUID,
					   .ProtocolUID = x.ProtokolleintragUID,
					   .SortId = x.SortId,
					   .Text = x.Text,
					   .WriterType = x.VerfasserTyp,
					   .WriterUID = x.VerfasserUID,
					   .Titel = x.Titel,
					   .WriterImage = If(writer IsNot Nothing, writer.ADR_Fotos.FotoKlein, Nothing),
					   .WriterName = If(writer IsNot Nothing, writer.Rufname, Nothing),
					   .WriterShortname = If(writer IsNot Nothing, writer.Kürzel, Nothing),
					   .InterExtern = x.InternExtern,
					   .Output = x.AnAnsprechpartnerAusgeben,
					   .Visibility = x.Sichtbarkeitkeit
					   }
		End Function

#Region "Implement IComponent"

#Region "ClearChanges"

		''' <summary>
		''' Also called after a successful parameterless save.
		''' </summary>
		Public Sub ClearChanges() Implements IProtocolsRepository.ClearChanges, IRepository.ClearChanges

			_changedProtocols.Clear()
			_deletedProtocols.Clear()
			_newProtocols.Clear()

		End Sub

#End Region

#Region "SaveChanges"

		Public Sub SaveChanges() Implements IProtocolsRepository.SaveChanges, IRepository.SaveChanges
			Using Context As Entities = _contextFactory.Invoke()

				Context.Database.Connection.Open()
				SaveChanges(Context)

				' If this throws, ClearChanges is skipped and the pending lists stay intact for a
				' retry.
				Context.SaveChanges()

				ClearChanges()

			End Using

		End Sub


		''' <summary>
		''' Only stages changes in the caller's context. Saving that context and clearing the
		''' pending lists are left to the caller.
		''' </summary>
		Public Sub SaveChanges(context As DataComponentContext) Implements IDataComponent.SaveChanges
			SaveChanges(context.EntitiesContext)
		End Sub


		''' <summary>
		''' Delete already removed deleted protocols from the changed list, so no row is both
		''' updated and removed.
		''' </summary>
		Public Sub SaveChanges(context As Entities)
			SaveChangedProtocols(context)
			SaveDeletedProtocols(context)
			SaveNewProtocols(context)
		End Sub
			

		Private Sub SaveNewProtocols(context As Entities)

			' The projection is deferred; AddRange enumerates it.
			Dim protocolsDb As IEnumerable(Of Lorvator.DataModels.HumanResources.Protokolle) = _newProtocols.Select(Function(x) New Lorvator.DataModels.HumanResources.Protokolle() With {
				.ErstellerUID = x.CreatorUID,
				.ErstelltAm = x.CreatedAt,
				.LinkTyp = x.LinkType,
				.LinkUID = x.LinkUID,
				.ProtokolleintragUID = x.ProtocolUID,
				.Text = x.Text,
				.VerfasserTyp = x.WriterType,
				.VerfasserUID = x.WriterUID,
				.Titel = x.Titel,
				.InternExtern = x.InterExtern,
				.Sichtbarkeitkeit = x.Visibility,
				.AnAnsprechpartnerAusgeben = x.Output
				})
			context.ProtokolleSet.AddRange(protocolsDb)

		End Sub


		Private Sub SaveDeletedProtocols(context As Entities)

			Dim protocols As List(Of Lorvator.DataModels.HumanResources.Protokolle)
			' Ids with no matching row are silently ignored.
			protocols = context.ProtokolleSet.Where(Function(x) _deletedProtocols.Contains(x.ProtokolleintragUID)).ToList()

			context.ProtokolleSet.RemoveRange(protocols)
		End Sub


		Private Sub SaveChangedProtocols(context As Entities)

			Dim protocols As List(Of Lorvator.DataModels.HumanResources.Protokolle)
			Dim protocol As Lorvator.DataModels.HumanResources.Protokolle

			' New protocols are excluded because they have no row yet; their values reach the
			' database through SaveNewProtocols.
			Dim changes = _changedProtocols.Except(_newProtocols).Select(Function(y) y.ProtocolUID)
			protocols = context.ProtokolleSet.Where(Function(x) changes.Contains(x.ProtokolleintragUID)).ToList()

			For Each TMData In _changedProtocols
				protocol = protocols.FirstOrDefault(Function(x) x.ProtokolleintragUID = TMData.ProtocolUID)

				' Skips protocols whose row was not found, such as new ones.
				If protocol Is Nothing Then Continue For

				' Only these fields are updated; creation data and link fields keep their stored
				' values.
				protocol.Text = TMData.Text
				protocol.VerfasserUID = TMData.WriterUID
				protocol.Titel = TMData.Titel
				protocol.InternExtern = TMData.InterExtern
				protocol.Sichtbarkeitkeit = TMData.Visibility
				protocol.AnAnsprechpartnerAusgeben = TMData.Output
			Next

		End Sub

#End Region

#End Region

	End Class
End Namespace
