Imports System.Data.Entity.Core.EntityClient
Imports System.Data.Entity.Validation
Imports System.IO
Imports Lorvator.DataModels.HumanResources
Imports Xunit

Namespace DataModelsHumanResources
    Public Class EntitiesTests
        ''' <summary>
        ''' The connection string as the program's callers give it to Entities: the model that
        ''' Alles.Metadata names, the provider MySql.Data.MySqlClient and the suite's MariaDB
        ''' from services/services.env (an environment variable of the same name wins).
        ''' </summary>
        Friend Shared Function ConnectionString() As String
            ' EntityConnectionStringBuilder merges the model metadata, the provider name and the
            ' MySQL connection string into one Entity Framework connection string. The
            ' commandinterceptors entry names MariaDbCollations by type and assembly, so every
            ' command passes through it.
            Return New EntityConnectionStringBuilder With {
                .Metadata = Alles.Metadata,
                .Provider = "MySql.Data.MySqlClient",
                .ProviderConnectionString = $"server=127.0.0.1;port={ServiceSettings.Get("MARIADB_PORT")};database={ServiceSettings.Get("MARIADB_DATABASE")};" &
                    $"user id={ServiceSettings.Get("MARIADB_USER")};password={ServiceSettings.Get("MARIADB_PASSWORD")};charset=utf8mb4;" &
                    "commandinterceptors=Lorvator.DataModels.HumanResources.MariaDbCollations, LorvatorDataModelsHumanResources"
            }.ConnectionString
        End Function

        <Fact>
        Public Sub SetAsReadOnlySwitchesOffTrackingLazyLoadingProxiesAndValidation()
            Using context = New Entities()
                Assert.Same(context, context.SetAsReadOnly())
                With context.Configuration
                    Assert.False(.AutoDetectChangesEnabled)
                    Assert.False(.LazyLoadingEnabled)
                    Assert.False(.ProxyCreationEnabled)
                    Assert.False(.UseDatabaseNullSemantics)
                    Assert.False(.ValidateOnSaveEnabled)
                End With
            End Using
        End Sub

        <Fact>
        Public Sub SavedEntityIsReadBackInANewContext()
            ' The row is read back through a second context, so the values come from the database
            ' and not from the first context's tracked entity.
            Dim id = Guid.NewGuid()
            Using context = New Entities(ConnectionString())
                context.ADR_BeschäftigungenSTDatenSet.Add(New ADR_BeschäftigungenSTDaten With {
                    .STUID = id, .BeschäftigungUID = Guid.NewGuid(), .GültigAb = New Date(2024, 1, 1), .Steuerklasse = 3, .SteuerID = "12345678901"})
                Assert.Equal(1, context.SaveChanges())
            End Using
            Using context = New Entities(ConnectionString()).SetAsReadOnly()
                Dim saved = context.ADR_BeschäftigungenSTDatenSet.Single(Function(x) x.STUID = id)
                Assert.Equal(3, saved.Steuerklasse)
                Assert.Equal("12345678901", saved.SteuerID)
                Assert.Equal(New Date(2024, 1, 1), saved.GültigAb)
            End Using
        End Sub

        <Fact>
        Public Sub ARowDeletedTwiceStaysDeleted()
            Dim id = Guid.NewGuid()
            Using context = New Entities(ConnectionString())
                context.ADR_BeschäftigungenSTDatenSet.Add(New ADR_BeschäftigungenSTDaten With {
                    .STUID = id, .BeschäftigungUID = Guid.NewGuid(), .GültigAb = New Date(2024, 1, 1), .Steuerklasse = 1, .SteuerID = "12345678901"})
                context.SaveChanges()
            End Using
            ' Both contexts load the row before either one saves, so each holds a delete for it.
            Using first = New Entities(ConnectionString()), second = New Entities(ConnectionString())
                first.ADR_BeschäftigungenSTDatenSet.Remove(first.ADR_BeschäftigungenSTDatenSet.Single(Function(x) x.STUID = id))
                second.ADR_BeschäftigungenSTDatenSet.Remove(second.ADR_BeschäftigungenSTDatenSet.Single(Function(x) x.STUID = id))
                first.SaveChanges()
                ' The first save removes the row, and the second save's delete finds no row. The
                ' test passes only if this call completes without throwing.
                second.SaveChanges()
            End Using
            Using context = New Entities(ConnectionString())
                Assert.False(context.ADR_BeschäftigungenSTDatenSet.Any(Function(x) x.STUID = id))
            End Using
        End Sub

        <Fact>
        Public Sub SaveChangesReportsValidationErrors()
            Using context = New Entities(ConnectionString())
                ' Steuerklasse is Required.
                context.ADR_BeschäftigungenSTDatenSet.Add(New ADR_BeschäftigungenSTDaten With {.STUID = Guid.NewGuid(), .GültigAb = Date.Today})
                ' The thrown message carries a German lead-in followed by the failing member
                ' names.
                Dim thrown = Assert.Throws(Of DbEntityValidationException)(Sub() context.SaveChanges())
                Assert.Contains(" Die Validierungsfehler sind: ", thrown.Message)
                Assert.Contains("Steuerklasse", thrown.Message)

                ' The entity is still in the Added state after the failed save, so this call
                ' validates it again. It returns a status instead of throwing, with exactly one
                ' error, on Steuerklasse.
                Dim status = context.SaveChangesWithValidation()
                Assert.False(status.IsValid)
                Assert.Equal("Steuerklasse", Assert.Single(status.EfErrors).MemberNames.Single())
            End Using
        End Sub
        <Fact>
        Public Sub EmploymentNameIsTheRufnameOfTheEmploymentsEmployee()
            ' The employment is linked to the employee only through MitarbeiterUID, and its name
            ' is expected to be the employee's Rufname.
            Dim employee = New ADR With {.MitarbeiterUID = Guid.NewGuid(), .Rufname = "Hanne"}
            Dim employment = New ADR_Beschäftigungen With {.BeschäftigungUID = Guid.NewGuid(), .MitarbeiterUID = employee.MitarbeiterUID}
            Using context = New Entities(ConnectionString())
                context.ADRSet.Add(employee)
                context.ADR_BeschäftigungenSet.Add(employment)
                context.SaveChanges()
            End Using
            Using context = New Entities(ConnectionString())
                Assert.Equal("Hanne", context.GetEmploymentName(employment.BeschäftigungUID))
                ' An unknown id and Nothing both give Nothing rather than an exception.
                Assert.Null(context.GetEmploymentName(Guid.NewGuid()))
                Assert.Null(context.GetEmploymentName(Nothing))
            End Using
        End Sub

        <Fact>
        Public Sub CityIsFoundByItsPostCodeInAnyAddressTable()
            ' A post code of this run only, so rows of earlier runs do not answer.
            Dim postCode = New Random().Next(10000, 99999).ToString()
            Using context = New Entities(ConnectionString())
                ' Rows left by an earlier run with the same code are removed in the same save that
                ' adds the new row.
                context.FST_BetriebeSet.RemoveRange(context.FST_BetriebeSet.Where(Function(x) x.PLZ = postCode))
                context.FST_BetriebeSet.Add(New FST_Betriebe With {.BetriebUID = Guid.NewGuid(), .PLZ = postCode, .Ort = "Lindau"})
                context.SaveChanges()
                Assert.Equal("Lindau", context.GetCityFromPostCode(postCode))
                ' The last four digits of the code give String.Empty, not Nothing, so a code is
                ' not matched by its suffix.
                Assert.Equal(String.Empty, context.GetCityFromPostCode(postCode.Substring(1)))
            End Using
        End Sub
    End Class
End Namespace
