Imports Lorvator.DataModels.HumanResources
Imports Repositories.EmployeePortal
Imports Xunit

Namespace DataTests
    ''' <summary>The employee portal's employments on MariaDB.</summary>
    Public Class EmployeePortalEmploymentsTests
        ''' <summary>
        ''' Checks the employee portal's view of an employment against rows written straight into
        ''' the HR tables. The employee's last name, the insurance company from the linked insurance
        ''' row and the web login code are read back. A changed tax id is then saved through the
        ''' same unit of work and read again through a new one.
        ''' </summary>
        <Fact>
        Public Sub EmploymentIsLoadedWithItsInsuranceAndWebLoginAndSavesItsTaxId()
            Dim employee As New ADR With {.MitarbeiterUID = Guid.NewGuid(), .Vorname = "Jana", .Name = "Sommer", .Rufname = "Jana"}
            Dim insurance As New ADR_BeschäftigungenSVDaten With {.SVUID = Guid.NewGuid(), .Krankenkasse = "AOK", .GültigAb = #2030-01-01#}
            Dim tax As New ADR_BeschäftigungenSTDaten With {.STUID = Guid.NewGuid(), .Steuerklasse = 1, .GültigAb = #2030-01-01#}
            ' The employment points to the insurance and tax rows by their ids, and the next two
            ' lines give those rows its id in turn, so the link runs both ways.
            Dim employment As New ADR_Beschäftigungen With {.BeschäftigungUID = Guid.NewGuid(), .MitarbeiterUID = employee.MitarbeiterUID, .SVUID = insurance.SVUID, .STUID = tax.STUID}
            insurance.BeschäftigungUID = employment.BeschäftigungUID
            tax.BeschäftigungUID = employment.BeschäftigungUID
            Store(employee, insurance, tax, employment,
                  New ADR_LoginCodes With {.LoginCodeUID = Guid.NewGuid(), .BeschäftigungUID = employment.BeschäftigungUID, .Gültigkeitsbereich = 2, .Benutzer = "jsommer", .LoginCode = "4711"})

            Dim portal As New EmployeePortalUnitOfWork(Contexts.ContextFactory)
            Dim loaded = portal.Employments.GetEmployments({employment.BeschäftigungUID}).Single()
            Assert.Equal("Sommer", loaded.LastName)
            Assert.Equal("AOK", loaded.InsuranceCompanyName)
            Assert.Equal("4711", loaded.WebsitePassword)
            loaded.TaxId = "12345678901"
            portal.Employments.MarkAsChanged(loaded)
            portal.SaveChanges()

            Assert.Equal("12345678901", New EmployeePortalUnitOfWork(Contexts.ContextFactory).Employments.GetEmployment(employment.BeschäftigungUID).TaxId)
        End Sub
    End Class
End Namespace
