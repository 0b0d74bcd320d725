Imports HumanResourcesEnums
Imports Models.Common
Imports Repositories.Common
Imports ViewModels.Common
Imports Xunit

Namespace DataTests
    ''' <summary>Categories, groups, states and types on MariaDB.</summary>
    Public Class CommonTests
        ''' <summary>
        ''' A category flagged as deleted must drop out of normal lookups but still be found when
        ''' deleted ones are asked for.
        ''' </summary>
        <Fact>
        Public Sub CancelledCategoryIsLeftOutUnlessAsked()
            Dim categories As New CategoriesRepository(Contexts.ContextFactory)
            ' A fresh id, the kind taken from the raw value 1, and a sort id of 3.
            Dim category As New Category With {.CategoryUID = Guid.NewGuid(), .Name = "Wartung", .ShortName = "WA", .Type = CType(1, KategorieTypen), .SortId = 3}
            categories.Add(category)
            categories.SaveChanges()
            Try
                Dim again As New CategoriesRepository(Contexts.ContextFactory)
                ' A second repository loads the category by id before it is flagged.
                Dim loaded = again.GetCategory(category.CategoryUID)
                Assert.Equal("Wartung", loaded.Name)
                ' Deletion here is the IsDeleted flag, saved as a change.
                loaded.IsDeleted = True
                again.MarkAsChanged(loaded)
                again.SaveChanges()

                Dim afterwards As New CategoriesRepository(Contexts.ContextFactory)
                ' A third repository reads from the database; by default, lookups by kind leave
                ' out the flagged category.
                Assert.DoesNotContain(afterwards.GetCategories(category.Type), Function(c) c.CategoryUID = category.CategoryUID)
                ' With getDeleted:=True the flagged category is included.
                Assert.Contains(afterwards.GetCategories(category.Type, getDeleted:=True), Function(c) c.CategoryUID = category.CategoryUID)
            Finally
                ' Removes the row even when an assertion fails.
                RemoveRows(Function(c) c.KategorienSet, Function(x) x.KategorieUID = category.CategoryUID)
            End Try
        End Sub

        <Fact>
        Public Sub GroupKeepsOnlyTheCategoriesPickedInItsViewModel()
            Dim categories As New CategoriesRepository(Contexts.ContextFactory)
            ' Three categories of the Konfessionen kind with fresh ids; ToList fixes the objects,
            ' so the ids stay the same on every use.
            Dim picked = {"Eins", "Zwei", "Drei"}.Select(Function(name) New Category With {.CategoryUID = Guid.NewGuid(), .Name = name, .Type = KategorieTypen.Konfessionen}).ToList()
            picked.ForEach(AddressOf categories.Add)
            ' The categories must be saved before LoadedGroups, or they would not be among the
            ' categories the editor loads.
            categories.SaveChanges()
            Dim viewModel = LoadedGroups()
            viewModel.CreateNewGroup()
            ' The group is kept so the Finally block can remove it and its links.
            Dim group = viewModel.SelectedGroup
            Try
                viewModel.GroupName = "Technik"
                ' Only a group limited to defined categories keeps category links.
                viewModel.GroupIsOnlyForDefinedCategories = True
                Pick(viewModel, picked(0), True)
                Pick(viewModel, picked(1), True)
                ' Eins and Zwei are picked and saved.
                viewModel.SaveDataAsync().Wait()

                Dim again = LoadedGroups()
                ' A fresh editor selects the same group by id, so its ticks come from the
                ' database.
                again.SelectedGroup = again.Groups.Single(Function(g) g.GroupUID = group.GroupUID)
                ' Unticks Eins and ticks Drei, leaving Zwei as stored.
                Pick(again, picked(0), False)
                Pick(again, picked(2), True)
                again.SaveDataAsync().Wait()

                Dim afterwards = LoadedGroups()
                afterwards.SelectedGroup = afterwards.Groups.Single(Function(g) g.GroupUID = group.GroupUID)
                Assert.Equal("Technik", afterwards.GroupName)
                ' Sorted selected names: Eins was removed, Zwei kept and Drei added, giving Drei,
                ' Zwei; the group name also survived.
                Assert.Equal({"Drei", "Zwei"}, afterwards.Categories.Where(Function(c) c.IsSelected).Select(Function(c) c.SelectableObject.Name).OrderBy(Function(x) x))
            Finally
                ' Removes the links first, then the group, then the three categories.
                RemoveRows(Function(c) c.GruppenKategorienSet, Function(x) x.GruppeUID = group.GroupUID)
                RemoveRows(Function(c) c.GruppenSet, Function(x) x.GruppeUID = group.GroupUID)
                ' The ids are gathered into a list that the removal predicate checks against.
                Dim ids = picked.Select(Function(c) c.CategoryUID).ToList()
                RemoveRows(Function(c) c.KategorienSet, Function(x) ids.Contains(x.KategorieUID))
            End Try
        End Sub

        ''' <summary>
        ''' Each call builds new repositories and loads again, so what it shows comes from the
        ''' database; its group kind is Konfessionen, like the test categories.
        ''' </summary>
        Private Shared Function LoadedGroups() As EditGroupsViewModel
            Dim viewModel As New EditGroupsViewModel(New GroupsRepository(Contexts.ContextFactory), New CategoriesRepository(Contexts.ContextFactory), GruppeTypen.Konfessionen, New Rethrowing())
            viewModel.LoadDataAsync().Wait()
            Return viewModel
        End Function

        ''' <summary>
        ''' Ticks or unticks the row for one category; Single fails if the category is not offered
        ''' or is offered twice.
        ''' </summary>
        Private Shared Sub Pick(viewModel As EditGroupsViewModel, category As Category, picked As Boolean)
            viewModel.Categories.Single(Function(c) c.SelectableObject.CategoryUID = category.CategoryUID).IsSelected = picked
        End Sub

        <Fact>
        Public Sub ATypesNoteStaysWhenItsNameIsEdited()
            Dim viewModel As New EditTypesViewModel(New TypesRepository(Contexts.ContextFactory), TypTypen.Berufe, New Rethrowing())
            ' Loading with Nothing selects no type before a new one is created.
            viewModel.LoadDataAsync(Nothing).Wait()
            viewModel.CreateNewType()
            Dim type = viewModel.SelectedType
            viewModel.TypeName = "Koch"
            viewModel.TypeNote = "Mit Gesundheitszeugnis"
            ' The new type is saved with both a name and a note.
            viewModel.SaveDataAsync().Wait()
            Try
                Dim again As New EditTypesViewModel(New TypesRepository(Contexts.ContextFactory), TypTypen.Berufe, New Rethrowing())
                ' Loading with the type's id selects it, so only the name is changed before the
                ' second save.
                again.LoadDataAsync(type.TypeUID).Wait()
                again.TypeName = "Koechin"
                again.SaveDataAsync().Wait()

                Dim afterwards As New EditTypesViewModel(New TypesRepository(Contexts.ContextFactory), TypTypen.Berufe, New Rethrowing())
                afterwards.LoadDataAsync(type.TypeUID).Wait()
                ' A third editor still reads the note that was saved first.
                Assert.Equal("Mit Gesundheitszeugnis", afterwards.TypeNote)
            Finally
                ' Removes the type row even when an assertion fails.
                RemoveRows(Function(c) c.TypenSet, Function(x) x.TypUID = type.TypeUID)
            End Try
        End Sub

        <Fact>
        Public Sub TypesEditedInTheirViewModelGiveTheDefaultOfTheirKind()
            Dim viewModel As New EditTypesViewModel(New TypesRepository(Contexts.ContextFactory), TypTypen.Versandinfo, New Rethrowing())
            viewModel.LoadDataAsync(Nothing).Wait()
            viewModel.CreateNewType()
            Dim first = viewModel.SelectedType
            viewModel.TypeName = "Paket"
            ' Sort ids −1000 and −999 put Paket before Brief.
            viewModel.TypeSortId = -1000
            viewModel.CreateNewType()
            Dim second = viewModel.SelectedType
            viewModel.TypeName = "Brief"
            viewModel.TypeSortId = -999
            ' A single save stores both new types.
            viewModel.SaveDataAsync().Wait()
            Try
                ' With the lower sort id, Paket is the default type of the kind.
                Assert.Equal("Paket", New TypesRepository(Contexts.ContextFactory).GetDefaultType(TypTypen.Versandinfo).Name)
                Dim again As New EditTypesViewModel(New TypesRepository(Contexts.ContextFactory), TypTypen.Versandinfo, New Rethrowing())
                again.LoadDataAsync(first.TypeUID).Wait()
                ' Deleting the first type in a fresh editor and saving makes Brief the default.
                again.DeleteSelectedType()
                again.SaveDataAsync().Wait()

                Dim afterwards As New TypesRepository(Contexts.ContextFactory)
                Assert.Equal(second.TypeUID, afterwards.GetDefaultType(TypTypen.Versandinfo).TypeUID)
                Assert.DoesNotContain(afterwards.GetTypes(TypTypen.Versandinfo), Function(t) t.TypeUID = first.TypeUID)
                ' The deleted type is still found when deleted types are asked for.
                Assert.Contains(afterwards.GetTypes(TypTypen.Versandinfo, getDeleted:=True), Function(t) t.TypeUID = first.TypeUID)
            Finally
                ' Removes both types even when an assertion fails.
                RemoveRows(Function(c) c.TypenSet, Function(x) x.TypUID = first.TypeUID OrElse x.TypUID = second.TypeUID)
            End Try
        End Sub
    End Class
End Namespace
