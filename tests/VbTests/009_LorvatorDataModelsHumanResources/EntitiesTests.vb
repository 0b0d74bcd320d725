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
            Dim dir = New FileInfo(GetType(EntitiesTests).Assembly.Location).Directory
            While Not File.Exists(Path.Combine(dir.FullName, "services", "services.env"))
                dir = dir.Parent
            End While
            Dim settings = File.ReadAllLines(Path.Combine(dir.FullName, "services", "services.env")).
                Where(Function(x) x.Contains("=") AndAlso Not x.StartsWith("#")).
                ToDictionary(Function(x) x.Split("="c)(0), Function(x) If(Environment.GetEnvironmentVariable(x.Split("="c)(0)), x.Substring(x.IndexOf("="c) + 1)))
            Return New EntityConnectionStringBuilder With {
                .Metadata = Alles.Metadata,
                .Provider = "MySql.Data.MySqlClient",
                .ProviderConnectionString = $"server=127.0.0.1;port={settings("MARIADB_PORT")};database={settings("MARIADB_DATABASE")};" &
                    $"user id={settings("MARIADB_USER")};password={settings("MARIADB_PASSWORD")};charset=utf8mb4;" &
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
        Public Sub SaveChangesReportsValidationErrors()
            Using context = New Entities(ConnectionString())
                ' Steuerklasse is Required.
                context.ADR_BeschäftigungenSTDatenSet.Add(New ADR_BeschäftigungenSTDaten With {.STUID = Guid.NewGuid(), .GültigAb = Date.Today})
                Dim thrown = Assert.Throws(Of DbEntityValidationException)(Sub() context.SaveChanges())
                Assert.Contains(" Die Validierungsfehler sind: ", thrown.Message)
                Assert.Contains("Steuerklasse", thrown.Message)

                Dim status = context.SaveChangesWithValidation()
                Assert.False(status.IsValid)
                Assert.Equal("Steuerklasse", Assert.Single(status.EfErrors).MemberNames.Single())
            End Using
        End Sub
    End Class
End Namespace
