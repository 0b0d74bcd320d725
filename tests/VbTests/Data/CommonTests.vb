Imports HumanResourcesEnums
Imports Models.Common
Imports Repositories.Common
Imports ViewModels.Common
Imports Xunit

Namespace DataTests
    ''' <summary>Categories, groups, states and types on MariaDB.</summary>
    Public Class CommonTests
        <Fact>
        Public Sub CancelledCategoryIsLeftOutUnlessAsked()
            Dim categories As New CategoriesRepository(Contexts.ContextFactory)
            Dim category As New Category With {.CategoryUID = Guid.NewGuid(), .Name = "Wartung", .ShortName = "WA", .Type = CType(1, KategorieTypen), .SortId = 3}
            categories.Add(category)
            categories.SaveChanges()
            Try
                Dim again As New CategoriesRepository(Contexts.ContextFactory)
                Dim loaded = again.GetCategory(category.CategoryUID)
                Assert.Equal("Wartung", loaded.Name)
                loaded.IsDeleted = True
                again.MarkAsChanged(loaded)
                again.SaveChanges()

                Dim afterwards As New CategoriesRepository(Contexts.ContextFactory)
                Assert.DoesNotContain(afterwards.GetCategories(category.Type), Function(c) c.CategoryUID = category.CategoryUID)
                Assert.Contains(afterwards.GetCategories(category.Type, getDeleted:=True), Function(c) c.CategoryUID = category.CategoryUID)
            Finally
                RemoveRows(Function(c) c.KategorienSet, Function(x) x.KategorieUID = category.CategoryUID)
            End Try
        End Sub

        <Fact>
        Public Sub GroupKeepsOnlyTheCategoriesItIsGiven()
            Dim first = Guid.NewGuid(), second = Guid.NewGuid(), third = Guid.NewGuid()
            Dim groups As New GroupsRepository(Contexts.ContextFactory)
            Dim group As New Group With {.GroupUID = Guid.NewGuid(), .Name = "Technik", .ShortName = "TE", .Type = CType(1, GruppeTypen), .OnlyForDefinedCategories = True, .Categories = New List(Of Guid) From {first, second}}
            groups.Add(group)
            groups.SaveChanges()
            Try
                Dim again As New GroupsRepository(Contexts.ContextFactory)
                Dim loaded = again.GetGroup(group.GroupUID)
                Assert.Equal({first, second}.OrderBy(Function(x) x), loaded.Categories.OrderBy(Function(x) x))
                loaded.Categories = New List(Of Guid) From {second, third}
                again.MarkAsChanged(loaded)
                again.SaveChanges()

                Dim afterwards = New GroupsRepository(Contexts.ContextFactory).GetGroups(group.Type)
                Assert.Equal({second, third}.OrderBy(Function(x) x), afterwards.Single(Function(g) g.GroupUID = group.GroupUID).Categories.OrderBy(Function(x) x))
            Finally
                RemoveRows(Function(c) c.GruppenKategorienSet, Function(x) x.GruppeUID = group.GroupUID)
                RemoveRows(Function(c) c.GruppenSet, Function(x) x.GruppeUID = group.GroupUID)
            End Try
        End Sub

        <Fact>
        Public Sub TypesEditedInTheirViewModelGiveTheDefaultOfTheirKind()
            Dim viewModel As New EditTypesViewModel(New TypesRepository(Contexts.ContextFactory), TypTypen.Versandinfo, New Rethrowing())
            viewModel.LoadDataAsync(Nothing).Wait()
            viewModel.CreateNewType()
            Dim first = viewModel.SelectedType
            viewModel.TypeName = "Paket"
            viewModel.TypeSortId = -1000
            viewModel.CreateNewType()
            Dim second = viewModel.SelectedType
            viewModel.TypeName = "Brief"
            viewModel.TypeSortId = -999
            viewModel.SaveDataAsync().Wait()
            Try
                Assert.Equal("Paket", New TypesRepository(Contexts.ContextFactory).GetDefaultType(TypTypen.Versandinfo).Name)
                Dim again As New EditTypesViewModel(New TypesRepository(Contexts.ContextFactory), TypTypen.Versandinfo, New Rethrowing())
                again.LoadDataAsync(first.TypeUID).Wait()
                again.DeleteSelectedType()
                again.SaveDataAsync().Wait()

                Dim afterwards As New TypesRepository(Contexts.ContextFactory)
                Assert.Equal(second.TypeUID, afterwards.GetDefaultType(TypTypen.Versandinfo).TypeUID)
                Assert.DoesNotContain(afterwards.GetTypes(TypTypen.Versandinfo), Function(t) t.TypeUID = first.TypeUID)
                Assert.Contains(afterwards.GetTypes(TypTypen.Versandinfo, getDeleted:=True), Function(t) t.TypeUID = first.TypeUID)
            Finally
                RemoveRows(Function(c) c.TypenSet, Function(x) x.TypUID = first.TypeUID OrElse x.TypUID = second.TypeUID)
            End Try
        End Sub
    End Class
End Namespace
