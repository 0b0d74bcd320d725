Imports Lorvator.DataModels.HumanResources
Imports Models.Worktimes
Imports Repositories.Worktimes
Imports Xunit

Namespace DataTests
    ''' <summary>Worktimes of employments through 012's worktimes repository on MariaDB.</summary>
    Public Class WorktimesRepositoryTests
        <Fact>
        Public Sub SavedTimeIsReadWithItsWorkplaceAndEmployeeAndAPendingEditWins()
            Dim businessId = Guid.NewGuid(), departmentId = Guid.NewGuid(), workplaceId = Guid.NewGuid()
            ' Suchcode 417 comes back as EmployeeId and Rufname as EmploymentNickname, so the read
            ' reaches the employee through the employment.
            Dim employee As New ADR With {.MitarbeiterUID = Guid.NewGuid(), .Vorname = "Ida", .Name = "Nord", .Rufname = "Idi", .Kürzel = "IN", .Suchcode = 417}
            Dim employment As New ADR_Beschäftigungen With {.BeschäftigungUID = Guid.NewGuid(), .MitarbeiterUID = employee.MitarbeiterUID, .Von = #2030-01-01#}
            ' The workplace links the business and the department, and all three names appear on
            ' the loaded time.
            Store(employee, employment,
                  New FST_Betriebe With {.BetriebUID = businessId, .Bezeichnung = "Hafen", .Kürzel = "HA"},
                  New FST_Abteilungen With {.AbteilungUID = departmentId, .Bezeichnung = "Lager", .Kürzel = "LA"},
                  New FST_Arbeitsplätze With {.ArbeitsplatzUID = workplaceId, .BetriebUID = businessId, .AbteilungUID = departmentId, .Bezeichnung = "Rampe", .Kürzel = "RA"})
            Dim worktimes As New WorktimesRepository(Contexts.ContextFactory)
            worktimes.Add(New Worktime With {.Id = Guid.NewGuid(), .EmploymentId = employment.BeschäftigungUID, .WorkplaceId = workplaceId, .Day = #2031-05-06#,
                                             .WorkStart = #2031-05-06 07:00:00#, .WorkEnd = #2031-05-06 15:00:00#, .WorkedHours = 8, .Note = "Inventur"})
            Save(AddressOf worktimes.SaveChanges)

            Dim again As New WorktimesRepository(Contexts.ContextFactory)
            ' The May range contains the time dated 6 May, and Single proves that exactly one time
            ' came back with its joined names.
            Dim loaded = again.GetWorktimes({employment.BeschäftigungUID}, #2031-05-01#, #2031-05-31#).Single()
            Assert.Equal({"Rampe", "Hafen", "Lager", "Idi"}, {loaded.WorkplaceName, loaded.BusinessName, loaded.DepartmentName, loaded.EmploymentNickname})
            Assert.Equal(417, loaded.EmployeeId)
            loaded.Note = "Inventur Halle 2"
            ' Without a save, the same repository returns the edited note after MarkAsChanged, so
            ' a pending edit takes precedence over the stored row in this read.
            again.MarkAsChanged(loaded)
            Assert.Equal("Inventur Halle 2", again.GetWorktimes({employment.BeschäftigungUID}, #2031-05-01#, #2031-05-31#).Single().Note)
            ' A June range leaves out the May time.
            Assert.Empty(again.GetWorktimes({employment.BeschäftigungUID}, #2031-06-01#, #2031-06-30#))
            ' A filter on the employment's state alone, with no employee categories.
            Dim byState As New WorktimesFilter With {.StartDate = #2031-05-01#, .EndDate = #2031-05-31#, .EmployeeStates = {CType(employment.Status, HumanResourcesEnums.Beschäftigungsstatus)}}
            ' This read returns the saved note "Inventur" rather than the pending edit. Single
            ' with a predicate allows other employments' May times in the result.
            Assert.Equal("Inventur", again.GetWorktimes(byState).Single(Function(x) x.EmploymentId = employment.BeschäftigungUID).Note)
        End Sub
    End Class
End Namespace
