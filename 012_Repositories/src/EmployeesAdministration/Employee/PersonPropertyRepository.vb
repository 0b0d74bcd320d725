' Buffers inserts, updates and deletions of person properties in memory and writes them to the
' database in one batch, while reads go straight to a fresh context. Add, Delete and MarkAsChanged
' only record entries in three sets. SaveChanges opens a context and applies the updates, then the
' deletions, then the inserts, commits once and empties the sets. GetPersonProperties returns
' every stored property together with the names of its category and group.
Imports HumanResources = Lorvator.DataModels.HumanResources

Namespace EmployeesAdministration.Employee
	Public Class PersonPropertyRepository
		Implements Models.EmployeesAdministration.Employee.IPersonPropertyRepository

		''' <summary>
		''' Invoked once per read or save, so each call works on its own context and disposes it at
		''' the end.
		''' </summary>
		Private _contextFactory As Func(Of HumanResources.Entities)
		Private _changed As HashSet(Of Models.EmployeesAdministration.Employee.PersonProperty) = New HashSet(Of Models.EmployeesAdministration.Employee.PersonProperty) ' liste der geänderten PersonPropertys
		''' <summary>
		''' Only the keys are kept, because a deletion needs nothing else.
		''' </summary>
		Private _deleted As HashSet(Of Guid) = New HashSet(Of Guid)
		Private _added As HashSet(Of Models.EmployeesAdministration.Employee.PersonProperty) = New HashSet(Of Models.EmployeesAdministration.Employee.PersonProperty)

		Public Sub New(ByVal contextFactory As Func(Of HumanResources.Entities))
			If (contextFactory Is Nothing) Then
				Throw New ArgumentNullException("contextFactory")
			End If

			_contextFactory = contextFactory
		End Sub


		Public Sub Add(personProperty As Models.EmployeesAdministration.Employee.PersonProperty) Implements Models.EmployeesAdministration.Employee.IPersonPropertyRepository.Add

			' Null and repeated entries are ignored, so each item is inserted at most once.
			If personProperty IsNot Nothing AndAlso Not _added.Contains(personProperty) Then

				_added.Add(personProperty)
			End If
		End Sub


		Public Sub Delete(personProperty As Models.EmployeesAdministration.Employee.PersonProperty) Implements Models.EmployeesAdministration.Employee.IPersonPropertyRepository.Delete

			If personProperty IsNot Nothing Then
				' An item that is still only in _added was never stored, so dropping it from the
				' buffer is enough and no delete is issued.
				If _added.Contains(personProperty) Then
					_added.Remove(personProperty)
				Else
					_deleted.Add(personProperty.PropertyUID)
				End If

				' Removing the item from _changed stops the save from updating a row that is being
				' deleted.
				_changed.Remove(personProperty)
			End If
		End Sub


		Public Sub MarkAsChanged(personProperty As Models.EmployeesAdministration.Employee.PersonProperty) Implements Models.EmployeesAdministration.Employee.IPersonPropertyRepository.MarkAsChanged

			If (personProperty IsNot Nothing AndAlso Not _changed.Contains(personProperty)) Then

				_changed.Add(personProperty)
			End If
		End Sub


		''' <summary>
		''' Every stored property with the names of its category and group.
		''' </summary>
		Public Function GetPersonProperties() As IEnumerable(Of Models.EmployeesAdministration.Employee.PersonProperty) Implements Models.EmployeesAdministration.Employee.IPersonPropertyRepository.GetPersonProperties
			Using ctx = _contextFactory.Invoke
				' Group Join with DefaultIfEmpty makes both joins left joins, so a property
				' without a category or group is still returned, with a null name for the missing
				' side. ToList loads the rows before the Using block disposes the context.
				Return (From p In ctx.FST_PropertiesSet
				        Group Join c In ctx.FST_PropertyKategorienSet On p.PropertyKategorieUID Equals c.PropertyKategorieUID Into categories = Group
				        From c In categories.DefaultIfEmpty()
				        Group Join g In ctx.FST_PropertyGruppenSet On p.PropertyGruppeUID Equals g.PropertyGruppeUID Into groups = Group
				        From g In groups.DefaultIfEmpty()
				        Select New Models.EmployeesAdministration.Employee.PersonProperty With {
				            .PropertyUID = p.PropertyUID, .Name = p.Bezeichnung, .ShortName = p.Kürzel, .SortId = p.SortId, .Color = p.Farbe, .Icon = p.Icon,
				            .CategoryUID = p.PropertyKategorieUID, .CategoryName = c.Bezeichnung, .GroupUID = p.PropertyGruppeUID, .GroupName = g.Bezeichnung}).ToList()
			End Using
		End Function


		Public Sub ClearChanges() Implements Models.EmployeesAdministration.Employee.IPersonPropertyRepository.ClearChanges

			_changed.Clear()
			_deleted.Clear()
			_added.Clear()
		End Sub


		Public Sub SaveChanges() Implements Models.EmployeesAdministration.Employee.IPersonPropertyRepository.SaveChanges

			Using ctx = _contextFactory.Invoke

				' für Performance
				ctx.Database.Connection.Open()

				' Wichtig, sonst wird Validierung 2x aufgerufen, SaveChanges löst wiederum ein SaveChanges aus!
				SaveChanges(ctx)

				' The updates, deletions and inserts are committed in this single call.
				' ClearChanges is reached only if it succeeds, so after an exception the buffers
				' stay filled and the save can be retried.
				ctx.SaveChanges()

				ClearChanges
			End Using
		End Sub

		''' <summary>
		''' Überladung, die einen Datenbankkontext erwartet
		''' </summary>
		''' <param name="context">Datenbankkontext</param>
		Public Sub SaveChanges(context As HumanResources.Entities)

			If _changed.Count > 0 Then SaveChangedPersonProperty(context)
			If _deleted.Count > 0 Then SaveDeletedPersonProperty(context)
			If _added.Count > 0 Then SaveNewPersonProperty(context)
		End Sub


		Private Sub SaveChangedPersonProperty(context As HumanResources.Entities)
			Dim changedPersons = _changed.Select(Function(x) x.PropertyUID)
			' One query loads all affected rows into a dictionary keyed by PropertyUID.
			Dim dbPersons = context.FST_PropertiesSet.Where(Function(x) changedPersons.Contains(x.PropertyUID)).ToDictionary(Function(x) x.PropertyUID, Function(x) x)

			Dim dbPerson As HumanResources.FST_Properties = Nothing
			For Each person In _changed
				' Items with no matching row are skipped without an error.
				If dbPersons.TryGetValue(person.PropertyUID, dbPerson) Then
					dbPerson.PropertyKategorieUID = person.CategoryUID
					dbPerson.Farbe = person.Color
					dbPerson.PropertyGruppeUID = person.GroupUID
					dbPerson.Icon = person.Icon
					dbPerson.Bezeichnung = person.Name
					dbPerson.Kürzel = person.ShortName
					dbPerson.SortId = person.SortId
				End If
			Next
		End Sub


		Private Sub SaveDeletedPersonProperty(context As HumanResources.Entities)
			' Each stub carries only its key. Setting its state to Deleted attaches it, so the row
			' is deleted without being loaded first.
			Dim deletedPersons = _deleted.Select(Function(d) New HumanResources.FST_Properties With {.PropertyUID = d}).ToList

			For Each person In deletedPersons
				context.Entry(person).State = Entity.EntityState.Deleted ' Person löschen
			Next
		End Sub


		Private Sub SaveNewPersonProperty(context As HumanResources.Entities)
			' Copies every buffered field into a new entity row, keeping the PropertyUID already
			' set on the model.
			Dim newpersons = _added.Select(Function(a) New HumanResources.FST_Properties With {.PropertyUID = a.PropertyUID, .PropertyKategorieUID = a.CategoryUID, .Farbe = a.Color, .PropertyGruppeUID = a.GroupUID, .Icon = a.Icon, .Bezeichnung = a.Name, .Kürzel = a.ShortName, .SortId = a.SortId})

			context.FST_PropertiesSet.AddRange(newpersons)
		End Sub
	End Class
End Namespace
