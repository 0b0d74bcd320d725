Imports HumanResourcesEnums
Imports Repositories.Solrotro
Imports ViewModels.Common
Imports ViewModels.Solrotro
Imports ViewModels.Solrotro.Administration
Imports Xunit

Namespace DataTests
    ''' <summary>Solrotro's administration of base types on the Solrotro unit of work, on MariaDB.</summary>
    Public Class BaseTypesTests
        ''' <summary>The page that holds the view model and saves the unit of work.</summary>
        Private Class SavingPage
            Implements ViewModels.IAutoSaveListener
            ''' <summary>
            ''' The unit of work that every child editor's repository belongs to, so one SaveChanges
            ''' writes all of their edits.
            ''' </summary>
            Public Work As SolrotroUnitOfWork
            Public Sub SaveChanges() Implements ViewModels.IAutoSaveListener.SaveChanges
                ' Each autosave raised through the page commits the shared unit of work to the
                ' database.
                Work.SaveChanges()
            End Sub
        End Class

        ''' <summary>The base types page as the program's view models factory builds it.</summary>
        Private Shared Function OpenPage(work As SolrotroUnitOfWork) As EditBaseTypesViewModel
            ' Each answer builds a real child editor with a fixed kind on the same unit of work,
            ' so the page runs as it does in the program.
            Dim factory As New InterfaceFake(Of ISolrotroViewModelsFactory)()
            ' The category-groups editor gets factory.Instance as well; the lambda reads factory
            ' only when it runs, so it can refer to the fake that is still being configured.
            factory.Answer("GetEditStatesViewModel", Function(a) New EditStatesViewModel(work.States, StatuswerteTypen.Kategorie, New Rethrowing(), Nothing, Nothing)).
                Answer("GetEditTypesViewModel", Function(a) New EditTypesViewModel(work.Typs, TypTypen.Fortbildung, New Rethrowing())).
                Answer("GetEditCategoriesViewModel", Function(a) New EditCategoriesViewModel(work.Categorys, KategorieTypen.Teilnehmernummer, New Rethrowing(), Nothing)).
                Answer("GetEditGroupsViewModel", Function(a) New EditGroupsViewModel(work.Groups, work.Categorys, EnumToEnumAssignments.CategoryGroups.GetCategoryGroupTyp(KategorieTypen.Teilnehmernummer), New Rethrowing())).
                Answer("GetEditCategoryGroupsViewModel", Function(a) New EditCategoryGroupViewModel(factory.Instance))
            Dim page As New EditBaseTypesViewModel(work, factory.Instance)
            ' The saving listener is attached before InitializeAsync, so autosave is already on
            ' when the child editors are set up.
            page.AddListener(New SavingPage With {.Work = work})
            ' Blocks until initialisation is done, because the test is a synchronous Sub.
            page.InitializeAsync().Wait()
            Return page
        End Function

        <Fact>
        Public Sub BaseTypesPageOffersItsKindsAndSavesANewState()
            ' Each page gets a fresh unit of work on the suite's context factory.
            Dim page = OpenPage(New SolrotroUnitOfWork(Contexts.ContextFactory, Nothing))
            ' The preselected kind of each list is among the kinds that list offers, and Aufgaben
            ' is among the state kinds.
            Assert.Contains(page.StateTypes, Function(p) p.Value = page.SelectedStateTyp)
            Assert.Contains(page.StateTypes, Function(p) p.Value = StatuswerteTypen.Aufgaben)
            Assert.Contains(page.TypeTypes, Function(p) p.Value = page.SelectedTypeType)
            Assert.Contains(page.CategoryTypes, Function(p) p.Value = page.SelectedCategoryTyp)

            ' No explicit save follows, so the new state reaches the database only through the
            ' autosave listener.
            page.EditStatesViewModel.CreateNewState()
            Dim created = page.EditStatesViewModel.SelectedState.StateUID
            Try
                ' A second page on its own unit of work proves the state was stored, and did not
                ' just stay in memory.
                Dim again = OpenPage(New SolrotroUnitOfWork(Contexts.ContextFactory, Nothing))
                ' "Neuer Status" is the name the reopened page shows for the created state.
                Assert.Equal("Neuer Status", again.EditStatesViewModel.States.Single(Function(s) s.StateUID = created).Name)
            Finally
                ' Deletes the created state even when an assertion fails.
                RemoveRows(Function(c) c.StatuswerteSet, Function(x) x.StatusUID = created)
            End Try
        End Sub

        <Fact>
        Public Sub ACategoryTickedForAGroupIsSavedAtOnce()
            ' The category-groups editor comes from the factory answer that hands it the same fake
            ' factory.
            Dim editor = OpenPage(New SolrotroUnitOfWork(Contexts.ContextFactory, Nothing)).EditCategoryGroupsViewModel
            editor.EditCategories.CreateNewCategoryAsync()
            ' The new category's id is taken from the editor's selection.
            Dim category = editor.EditCategories.SelectedCategory.CategoryUID
            editor.EditGroups.CreateNewGroup()
            Dim group = editor.EditGroups.SelectedGroup
            Try
                ' Restricts the group to chosen categories, so the category list offers choices to
                ' tick.
                editor.EditGroups.GroupIsOnlyForDefinedCategories = True
                ' Ticking the box is the only step; no save is called.
                editor.EditGroups.Categories.Single(Function(c) c.SelectableObject.CategoryUID = category).IsSelected = True
                ' A separate groups repository on the context factory reads the group back, so the
                ' result reflects stored rows.
                Dim stored = New Repositories.Common.GroupsRepository(Contexts.ContextFactory).GetGroups(group.Type, False).Single(Function(g) g.GroupUID = group.GroupUID)
                ' The stored group lists exactly the ticked category.
                Assert.Equal({category}, stored.Categories)
            Finally
                ' Removes the link rows before the group and category they refer to.
                RemoveRows(Function(c) c.GruppenKategorienSet, Function(x) x.GruppeUID = group.GroupUID)
                RemoveRows(Function(c) c.GruppenSet, Function(x) x.GruppeUID = group.GroupUID)
                RemoveRows(Function(c) c.KategorienSet, Function(x) x.KategorieUID = category)
            End Try
        End Sub
    End Class
End Namespace
