' Entity Framework context for the human resources model that exposes one DbSet per entity type, a
' few lookup helpers, and save methods that turn database failures into results a caller can show.
' SaveChangesWithValidation is the outer entry point for saving. It calls the overridden
' SaveChanges, which retries once after an optimistic concurrency conflict and rewrites validation
' exceptions so they carry their messages. It then maps validation errors and known SQL error
' numbers into an EfStatus. GetEmploymentName and GetCityFromPostCode query across several of the
' sets, while GetCleanInternationalTelefone only marks a database function for LINQ to Entities to
' translate. The model is not built from the classes, so OnModelCreating throws, and SetAsReadOnly
' can be chained after construction to turn off tracking features for query-only work.
Option Strict On
Option Explicit On

Imports System.Linq
Imports HumanResourcesEnums
Imports System.Data.Entity
Imports System.ComponentModel.DataAnnotations
Imports System.Data.Entity.Validation
Imports System.Data.SqlClient
Imports System.Data.Entity.Core
Imports System.Data.Entity.Infrastructure
Imports System.Linq.Expressions

''' <summary>
''' Instances follow the usual DbContext rules: each one tracks the entities it loads or is given,
''' opens its connection as needed, and is meant to be disposed after a unit of work rather than
''' shared across threads.
''' </summary>
Public Class Entities
    Inherits DbContext

#Region "Initialisierung"
    ''' <summary>
    ''' Changes the Configuration of this instance in place and returns the same instance, so it can
    ''' be chained right after construction, for example New Entities().SetAsReadOnly(). Nothing in
    ''' this class switches the settings back, so they hold for the rest of the context's life.
    ''' </summary>
    Public Function SetAsReadOnly() As Entities
        With Configuration
            ' Without automatic change detection, EF no longer compares tracked entities with
            ' their snapshots before queries and saves. Edits made to loaded objects then go
            ' unnoticed by SaveChanges unless DetectChanges is called, and reads get cheaper in
            ' exchange.
            .AutoDetectChangesEnabled = False
            ' With lazy loading and proxy creation both off, queried entities are plain instances
            ' of the model classes. Their navigation properties stay empty unless they are loaded
            ' explicitly, for example with Include in the query.
            .LazyLoadingEnabled = False
            .ProxyCreationEnabled = False
            ' False keeps EF adding extra null checks to the generated SQL, so comparisons with
            ' Nothing in LINQ behave as they do in .NET rather than following SQL three-valued
            ' logic.
            .UseDatabaseNullSemantics = False
            ' Entity validation is skipped on save, so a save from a context in this mode does not
            ' raise the DbEntityValidationException that SaveChangesWithValidation reports as an
            ' EfStatus.
            .ValidateOnSaveEnabled = False
        End With
        Return Me
    End Function
#End Region

#Region "Funktionen"
    ''' <summary>
    ''' Looks up the Rufname of the employee behind one employment. The employment row in
    ''' ADR_BeschäftigungenSet is matched by its BeschäftigungUID and joined on MitarbeiterUID to
    ''' that employee's row in ADRSet; the whole expression runs as one database query.
    ''' </summary>
    Public Function GetEmploymentName(id As Guid?) As String
        ' Nothing and Guid.Empty both count as "no employment" and return Nothing without a
        ' database round trip.
        If Not id.HasValue OrElse id.Value = Guid.Empty Then Return Nothing
        ' FirstOrDefault executes the query. It gives Nothing when no employment matches or no ADR
        ' row shares its MitarbeiterUID, and a matching row whose Rufname is Nothing also yields
        ' Nothing.
        Return (From x In ADR_BeschäftigungenSet
            Join y In ADRSet On x.MitarbeiterUID Equals y.MitarbeiterUID
            Where x.BeschäftigungUID = id
            Select y.Rufname).FirstOrDefault
    End Function

    ''' <summary>
    ''' The attribute tells LINQ to Entities to translate a call to this method inside a query into
    ''' a call to the store function GetCleanInternationalTelefone in the
    ''' HumanResourcesDataModel.Store namespace. So it can only appear inside queries built on the
    ''' sets of this context, for example in a Where or Select over a phone column.
    ''' </summary>
    <DbFunction("HumanResourcesDataModel.Store", "GetCleanInternationalTelefone")>
    Public Function GetCleanInternationalTelefone(ByVal temp As String) As String
        ' Reached only when the method is called as ordinary code outside a translated query; the
        ' body never computes a value itself.
        Throw New NotSupportedException("Direct calls are not supported")
    End Function

    ''' <summary>
    ''' Finds a city name for a postcode by searching the PLZ columns of twelve sets, from
    ''' LebenslaufStationenSet and ADRSet through the FST, customer and contact sets to TermineSet,
    ''' and returns the Ort of one match.
    ''' </summary>
    Public Function GetCityFromPostCode(postCode As String) As String
        ' Blank input or any length other than five returns String.Empty. For example "1010" (four
        ' characters) and "12345A" (six) stop here, while "ABCDE" passes because length is the
        ' only format rule. A well-formed code found nowhere instead returns Nothing from
        ' FirstOrDefault, so callers see two different "no city" values.
        If String.IsNullOrWhiteSpace(postCode) OrElse postCode.Length <> 5 Then Return String.Empty
        ' The twelve Select clauses are combined with Union into a single database query, and
        ' FirstOrDefault picks one name from the combined result. No ordering is applied, so if
        ' 12345 is stored with two different places, the database decides which one comes back. A
        ' row whose Ort is Nothing can also be the one returned.
        Return (From x In LebenslaufStationenSet Where x.PLZ = postCode Select x.Ort).
            Union(From x In ADRSet Where x.PLZ = postCode Select x.Ort).
            Union(From x In LocationsSet Where x.PLZ = postCode Select x.Ort).
            Union(From x In FSTSet Where x.Plz = postCode Select x.Ort).
            Union(From x In FST_BetriebeSet Where x.PLZ = postCode Select x.Ort).
            Union(From x In FST_FirmenSet Where x.PLZ = postCode Select x.Ort).
            Union(From x In FST_OrganisationenSet Where x.PLZ = postCode Select x.Ort).
            Union(From x In AnsprechpartnerSet Where x.PLZ = postCode Select x.Ort).
            Union(From x In KundenSet Where x.PLZ = postCode Select x.Ort).
            Union(From x In KundenbetriebeSet Where x.PLZ = postCode Select x.Ort).
            Union(From x In KundenfirmenSet Where x.PLZ = postCode Select x.Ort).
            Union(From x In TermineSet Where x.PLZ = postCode Select x.Ort).Distinct.
            FirstOrDefault
    End Function

    ''' <summary>
    ''' Hält den Erfolg oder Misserfolg einer Transaktion fest, die z.B. durch textuelle und bindbare Aufbereitung der Ergebnisse in einer View genutzt werden kann.
    ''' </summary>
    Public Class EfStatus
        ''' <summary>
        ''' Nothing means success. Any list, even an empty one, marks the status as failed. Only the
        ''' two SetErrors overloads assign it, and each one replaces the previous list rather than
        ''' appending to it.
        ''' </summary>
        Private _errors As List(Of ValidationResult)

        ''' <summary>
        ''' Tests only whether a list was set, so calling SetErrors with an empty sequence gives
        ''' IsValid False with no error to show.
        ''' </summary>
        Public ReadOnly Property IsValid As Boolean
            Get
                Return _errors Is Nothing
            End Get
        End Property

        Public ReadOnly Property EfErrors As IReadOnlyList(Of ValidationResult)
            Get
                ' Falls back to a fresh empty list on success, so callers can bind to it or loop
                ' over it without checking for Nothing.
                Return If(_errors, New List(Of ValidationResult))
            End Get
        End Property

        ''' <summary>
        ''' Flattens EF validation results: each property error of each entity becomes one
        ''' ValidationResult whose only member name is that PropertyName. For example, one entity
        ''' with two errors and another with one give three results. It returns Me so a Catch block
        ''' can return the status in one statement.
        ''' </summary>
        Public Function SetErrors(errors As IEnumerable(Of DbEntityValidationResult)) As EfStatus
            ' ToList runs the query at once, so the status holds a fixed snapshot and does not
            ' depend on the exception object afterwards.
            _errors = (From x In errors
                       From y In x.ValidationErrors
                       Select New ValidationResult(y.ErrorMessage, {y.PropertyName})).ToList()
            Return Me
        End Function

        ''' <summary>
        ''' Used by SaveChangesWithValidation for the messages decoded from SQL errors; those
        ''' results carry no member names.
        ''' </summary>
        Public Function SetErrors(errors As IEnumerable(Of ValidationResult)) As EfStatus
            ' The results are copied into a new list, so later changes to the caller's sequence do
            ' not reach the status. The argument must not be Nothing, since ToList would throw on
            ' it.
            _errors = errors.ToList
            Return Me
        End Function


    End Class

    ''' <summary>
    ''' Turns a failed update into user messages when the failure came from SQL Server. It looks
    ''' exactly two levels down the exception chain and reads the number of every SqlError the
    ''' server reported. It returns Nothing rather than an empty list when nothing could be
    ''' translated, and SaveChangesWithValidation uses that as its signal to rethrow.
    ''' </summary>
    Private Function TryDecodeDbUpdateException(ex As DbUpdateException, sqlErrorTextDict As Dictionary(Of Integer, String)) As IEnumerable(Of ValidationResult)
        ' The chain must be DbUpdateException, then UpdateException, then SqlException. A
        ' SqlException at any other depth, or another provider's exception, is not examined. A
        ' missing inner exception at either level also ends here, because TypeOf on Nothing is
        ' False.
        If Not TypeOf ex.InnerException Is UpdateException OrElse Not TypeOf ex.InnerException.InnerException Is SqlException Then Return Nothing
        Dim innerSqlException = DirectCast(ex.InnerException.InnerException, SqlException)
        Dim result = New List(Of ValidationResult)
        ' Every error in the collection is checked, so one exception can yield several messages.
        ' Numbers missing from the dictionary are skipped silently, and a number reported twice
        ' adds its text twice.
        For i As Integer = 0 To innerSqlException.Errors.Count - 1
            Dim errorNumber = innerSqlException.Errors(i).Number
            Dim errorText = String.Empty
            ' Example: errors numbered 547 and 2601 give both texts of _sqlErrorTextDict in that
            ' order, while errors whose numbers are not keys of the dictionary add nothing.
            If sqlErrorTextDict.TryGetValue(errorNumber, errorText) Then
                result.Add(New ValidationResult(errorText))
            End If
        Next
        ' An empty result becomes Nothing, so an exception that carries only unknown numbers is
        ' handled like one that did not come from SQL at all.
        Return If(result.Any, result, Nothing)
    End Function

    ''' <summary>
    ''' Shared by all context instances and only read after initialization. The keys are compared
    ''' with SqlError.Number, and each value is the English text reported for that number. Adding an
    ''' entry makes SaveChangesWithValidation return a status for that number instead of rethrowing.
    ''' </summary>
    Private Shared ReadOnly _sqlErrorTextDict As New Dictionary(Of Integer, String) From {
            {547, "This operation failed because another data entry uses this entry."},
            {2601, "One of the properties is marked as Unique index and there is already an entry with that value."}
        }

    ''' <summary>
    ''' Saves and reports the outcome as an EfStatus instead of throwing for the two failure kinds
    ''' it understands: entity validation errors, and database errors whose numbers appear in
    ''' _sqlErrorTextDict. Any other exception, including a DbUpdateException that cannot be
    ''' decoded, reaches the caller unchanged.
    ''' </summary>
    Public Function SaveChangesWithValidation() As EfStatus
        Dim status = New EfStatus
        Try
            ' Calls the overridden SaveChanges below, so the single concurrency retry and the
            ' rewording of validation messages have already happened when an exception arrives
            ' here. The reworded DbEntityValidationException keeps EntityValidationErrors, which
            ' is why the first Catch still finds every property error.
            SaveChanges()
        Catch x As DbEntityValidationException
            Return status.SetErrors(x.EntityValidationErrors)
        Catch x As DbUpdateException
            ' A concurrency failure from the retry is also a DbUpdateException and is decoded the
            ' same way, so it is rethrown unless its inner chain matches the expected SqlException
            ' shape.
            Dim errors = TryDecodeDbUpdateException(x, _sqlErrorTextDict)

            ' Throw without an argument rethrows the caught exception with its original stack
            ' trace.
            If errors Is Nothing Then Throw
            Return status.SetErrors(errors)
        End Try
        ' Reached only after a save without any exception; the status then has no error list and
        ' IsValid is True.
        Return status
    End Function

    ''' <summary>
    ''' Tries a normal save first. On an optimistic concurrency conflict it adjusts the conflicting
    ''' entries and tries exactly once more. Exceptions raised by that second attempt leave the
    ''' method as they are, because a Catch block does not handle what is thrown inside a sibling
    ''' Catch.
    ''' </summary>
    Public Overrides Function SaveChanges() As Integer
        Try
            Return MyBase.SaveChanges()
        Catch ex As DbUpdateConcurrencyException
            ' ex.Entries holds only the entries EF reported as conflicting. Other pending changes
            ' are left as they were and are sent again by the retry along with them.
            For Each entry As DbEntityEntry In ex.Entries
                ' Reads the current database values of the entry's row; this is one query per
                ' conflicting entry.
                Dim newValues = entry.GetDatabaseValues()
                ' Nothing means the row was deleted in the meantime. A pending delete is then
                ' already done, so that entry is detached. Any other entry is marked Added,
                ' which makes the retry insert it again with its current values, instead of
                ' updating a row that no longer exists.
                If newValues Is Nothing Then
                    entry.State = If(entry.State = EntityState.Deleted, EntityState.Detached, EntityState.Added)
                Else
                    ' Taking the database values as the new originals while keeping the current
                    ' values means the retry writes this context's values over what was stored in
                    ' between. The concurrency check then compares against the values just read,
                    ' so the second update matches unless the row changed yet again.
                    entry.OriginalValues.SetValues(newValues)
                End If
            Next
            ' Calls the base method directly so that a conflict in the retry cannot loop back into
            ' this handler.
            Return MyBase.SaveChanges()
        Catch x As DbEntityValidationException
            ' Joins every property error of every entity with "; ", for example "Name is required;
            ' Code is too long" for two errors, so the details travel in Message itself.
            Dim eMessage = String.Join("; ", x.EntityValidationErrors.SelectMany(Function(y) y.ValidationErrors).Select(Function(z) z.ErrorMessage))
            ' The new exception keeps the original EntityValidationErrors so callers such as
            ' SaveChangesWithValidation can still inspect them. The caught exception is not
            ' attached as InnerException, so its stack trace is not carried along.
            Throw New DbEntityValidationException(x.Message & " Die Validierungsfehler sind: " & eMessage, x.EntityValidationErrors)

        End Try
    End Function

    ''' <summary>
    ''' Wird im Model First Ansatz nicht benötigt, erzeugt nur Verwirrung.
    ''' </summary>
    Protected Overrides Sub OnModelCreating(modelBuilder As DbModelBuilder)
        ' EF calls OnModelCreating only when it builds the model from the classes by convention.
        ' Throwing here makes a context whose connection string lacks the model metadata fail
        ' right away instead of running against a model guessed from the classes.
        Throw New UnintentionalCodeFirstException()
    End Sub

    ''' <summary>
    ''' Accepts either a connection string name in the form name=... or a full connection string.
    ''' Because OnModelCreating rejects building the model from code, the string must lead EF to the
    ''' model metadata for the context to work.
    ''' </summary>
    Public Sub New(ConnectionString As String)
        MyBase.New(ConnectionString)
    End Sub

    Public Sub New()
        ' "name=Entities" makes EF look up a connection string called Entities in the application
        ' configuration and fail if none exists, instead of falling back to a database chosen by
        ' convention.
        MyBase.New("name=Entities")
    End Sub

#End Region

#Region "Tabellen"

    ''' <summary>
    ''' Each property gives LINQ access to one entity set of the model, and GetEmploymentName starts
    ''' its join from this one. The DbContext constructor assigns a set to every public settable
    ''' DbSet property, so none of them is Nothing after construction.
    ''' </summary>
    Public Overridable Property ADR_BeschäftigungenSet As DbSet(Of ADR_Beschäftigungen)
    Public Overridable Property ADR_BeschäftigungsjahresdatenSet As DbSet(Of ADR_Beschäftigungsjahresdaten)
    Public Overridable Property ADR_BeschäftigungsmeldungenSet As DbSet(Of ADR_Beschäftigungsmeldungen)
    Public Overridable Property ADR_BeschäftigungsvertragsdatenSet As DbSet(Of ADR_Beschäftigungsvertragsdaten)
    Public Overridable Property ADR_EinsetzbarkeitenSet As DbSet(Of ADR_Einsetzbarkeiten)
    Public Overridable Property ADR_FehlzeitenSet As DbSet(Of ADR_Fehlzeiten)
    Public Overridable Property ADR_FotosSet As DbSet(Of ADR_Fotos)
    Public Overridable Property ADR_FremdbeschäftigungenSet As DbSet(Of ADR_Fremdbeschäftigungen)
    Public Overridable Property ADR_NotwendigeUnterlagenSet As DbSet(Of ADR_NotwendigeUnterlagen)
    Public Overridable Property ADR_PropertiesSet As DbSet(Of ADR_Properties)
    Public Overridable Property ADR_RechteFunktionenSet As DbSet(Of ADR_RechteFunktionen)
    Public Overridable Property ADR_SollschichtenmodelleSet As DbSet(Of ADR_Sollschichtenmodelle)
    Public Overridable Property ADR_SollzeitenSet As DbSet(Of ADR_Sollzeiten)
    Public Overridable Property ADR_SollzeitenAusnahmenSet As DbSet(Of ADR_SollzeitenAusnahmen)
    Public Overridable Property ADR_SprachmodelleSet As DbSet(Of ADR_Sprachmodelle)
    Public Overridable Property ADR_TeamZuordnungenSet As DbSet(Of ADR_TeamZuordnungen)
    Public Overridable Property ADR_UpAndDownsSet As DbSet(Of ADR_UpAndDowns)
    Public Overridable Property ADR_WünscheSet As DbSet(Of ADR_Wünsche)
    Public Overridable Property ADR_ZeitenSet As DbSet(Of ADR_Zeiten)
    Public Overridable Property ADR_ZeitkontoAusgleicheSet As DbSet(Of ADR_ZeitkontoAusgleiche)
    Public Overridable Property AgendenSet As DbSet(Of Agenden)
    Public Overridable Property BedarfSet As DbSet(Of Bedarf)
    Public Overridable Property Bedarf_SchablonenSet As DbSet(Of Bedarf_Schablonen)
    Public Overridable Property BundesländerSet As DbSet(Of Bundesländer)
    Public Overridable Property CultureStringsSet As DbSet(Of CultureStrings)
    Public Overridable Property CustomizationObjectsSet As DbSet(Of CustomizationObjects)
    Public Overridable Property DbSchemaInformationenSet As DbSet(Of DbSchemaInformationen)
    Public Overridable Property DokumenteSet As DbSet(Of Dokumente)
    ''' <summary>
    ''' Searched by GetCityFromPostCode through its Plz property, spelled differently from the PLZ
    ''' property it reads on the other sets.
    ''' </summary>
    Public Overridable Property FSTSet As DbSet(Of FST)
    Public Overridable Property FST_AbteilungenSet As DbSet(Of FST_Abteilungen)
    Public Overridable Property FST_ArbeitsplätzeSet As DbSet(Of FST_Arbeitsplätze)
    Public Overridable Property FST_BedienerZuordnungenSet As DbSet(Of FST_BedienerZuordnungen)
    Public Overridable Property FST_BenutzerSet As DbSet(Of FST_Benutzer)
    Public Overridable Property FST_BenutzerrechteSet As DbSet(Of FST_Benutzerrechte)
    Public Overridable Property FST_BenutzerrollenSet As DbSet(Of FST_Benutzerrollen)
    Public Overridable Property FST_BeschäftigungsartenSet As DbSet(Of FST_Beschäftigungsarten)
    ''' <summary>
    ''' FST_BetriebeSet, FST_FirmenSet and FST_OrganisationenSet are the next three sources of
    ''' GetCityFromPostCode after FSTSet, each matched on PLZ.
    ''' </summary>
    Public Overridable Property FST_BetriebeSet As DbSet(Of FST_Betriebe)
    Public Overridable Property FST_DokumentArtenSet As DbSet(Of FST_DokumentArten)
    Public Overridable Property FST_DokumentArtGruppenSet As DbSet(Of FST_DokumentArtGruppen)
    Public Overridable Property FST_DokumentArtKategorienSet As DbSet(Of FST_DokumentArtKategorien)
    Public Overridable Property FST_EntlohnungsKostengruppenSet As DbSet(Of FST_EntlohnungsKostengruppen)
    Public Overridable Property FST_ExportDefinitionenSet As DbSet(Of FST_ExportDefinitionen)
    Public Overridable Property FST_FehlgründeSet As DbSet(Of FST_Fehlgründe)
    Public Overridable Property FST_FeiertageSet As DbSet(Of FST_Feiertage)
    Public Overridable Property FST_FeiertageZuordnungenSet As DbSet(Of FST_FeiertageZuordnungen)
    Public Overridable Property FST_FirmenSet As DbSet(Of FST_Firmen)
    Public Overridable Property FST_HappeningsSet As DbSet(Of FST_Happenings)
    Public Overridable Property FST_InfoGruppenSet As DbSet(Of FST_InfoGruppen)
    Public Overridable Property FST_InfotypenSet As DbSet(Of FST_Infotypen)
    Public Overridable Property FST_KostenmodelldetailsSet As DbSet(Of FST_Kostenmodelldetails)
    Public Overridable Property FST_KostenmodelleSet As DbSet(Of FST_Kostenmodelle)
    Public Overridable Property FST_KostenstellenSet As DbSet(Of FST_Kostenstellen)
    Public Overridable Property FST_ListengruppenSet As DbSet(Of FST_Listengruppen)
    Public Overridable Property FST_MitarbeitergruppenSet As DbSet(Of FST_Mitarbeitergruppen)
    Public Overridable Property FST_MitarbeiterSortiergruppenSet As DbSet(Of FST_MitarbeiterSortiergruppen)
    Public Overridable Property FST_NummernkreiseSet As DbSet(Of FST_Nummernkreise)
    Public Overridable Property FST_OrganisationenSet As DbSet(Of FST_Organisationen)
    Public Overridable Property FST_PropertiesSet As DbSet(Of FST_Properties)
    Public Overridable Property FST_PropertyGruppenSet As DbSet(Of FST_PropertyGruppen)
    Public Overridable Property FST_PropertyKategorienSet As DbSet(Of FST_PropertyKategorien)
    Public Overridable Property FST_PropertyListValuesSet As DbSet(Of FST_PropertyListValues)
    Public Overridable Property FST_RäumeSet As DbSet(Of FST_Räume)
    Public Overridable Property FST_RaumgruppenSet As DbSet(Of FST_Raumgruppen)
    Public Overridable Property FST_RechteFunktionenSet As DbSet(Of FST_RechteFunktionen)
    Public Overridable Property FST_RegionenSet As DbSet(Of FST_Regionen)
    Public Overridable Property FST_ReservierungsgruppenSet As DbSet(Of FST_Reservierungsgruppen)
    Public Overridable Property FST_ReservierungskategorienSet As DbSet(Of FST_Reservierungskategorien)
    Public Overridable Property FST_ReservierungstypenSet As DbSet(Of FST_Reservierungstypen)
    Public Overridable Property FST_RollenSet As DbSet(Of FST_Rollen)
    Public Overridable Property FST_Rollen_CustomizationObjectsSet As DbSet(Of FST_Rollen_CustomizationObjects)
    Public Overridable Property FST_RollenrechteSet As DbSet(Of FST_Rollenrechte)
    Public Overridable Property FST_SchichtenSet As DbSet(Of FST_Schichten)
    Public Overridable Property FST_SchichtenZuordnungenSet As DbSet(Of FST_SchichtenZuordnungen)
    Public Overridable Property FST_SollschichtenmodelleSet As DbSet(Of FST_Sollschichtenmodelle)
    Public Overridable Property FST_SondertageSet As DbSet(Of FST_Sondertage)
    Public Overridable Property FST_SondertageGruppenSet As DbSet(Of FST_SondertageGruppen)
    Public Overridable Property FST_SondertageKategorienSet As DbSet(Of FST_SondertageKategorien)
    Public Overridable Property FST_SondertageZuordnungenSet As DbSet(Of FST_SondertageZuordnungen)
    Public Overridable Property FST_SprachmodelleSet As DbSet(Of FST_Sprachmodelle)
    Public Overridable Property FST_StempelmodelleSet As DbSet(Of FST_Stempelmodelle)
    Public Overridable Property FST_TagesabschnitteSet As DbSet(Of FST_Tagesabschnitte)
    Public Overridable Property FST_TagesabschnittsgruppenSet As DbSet(Of FST_Tagesabschnittsgruppen)
    Public Overridable Property FST_TagesklassenSet As DbSet(Of FST_Tagesklassen)
    Public Overridable Property FST_TätigkeitenSet As DbSet(Of FST_Tätigkeiten)
    Public Overridable Property FST_TätigkeitenZuordnungenSet As DbSet(Of FST_TätigkeitenZuordnungen)
    Public Overridable Property FST_TeamsSet As DbSet(Of FST_Teams)
    Public Overridable Property FST_UmsatzbeständeSet As DbSet(Of FST_Umsatzbestände)
    Public Overridable Property FST_VorschlagsgruppenSet As DbSet(Of FST_Vorschlagsgruppen)
    Public Overridable Property FST_WunschbuchtypenSet As DbSet(Of FST_Wunschbuchtypen)
    Public Overridable Property FST_ZeiträumeSet As DbSet(Of FST_Zeiträume)
    Public Overridable Property FST_ZeiträumeZuordnungenSet As DbSet(Of FST_ZeiträumeZuordnungen)
    Public Overridable Property FST_ZeitraumGruppenSet As DbSet(Of FST_ZeitraumGruppen)
    Public Overridable Property FST_ZeitraumKategorienSet As DbSet(Of FST_ZeitraumKategorien)
    Public Overridable Property FST_ZeittypenSet As DbSet(Of FST_Zeittypen)
    Public Overridable Property FST_ZielschwellenSet As DbSet(Of FST_Zielschwellen)
    Public Overridable Property LorvatorSet As DbSet(Of Lorvator)
    Public Overridable Property Info_EinträgeSet As DbSet(Of Info_Einträge)
    Public Overridable Property InfoItemFramesSet As DbSet(Of InfoItemFrames)
    Public Overridable Property InfoItemsSet As DbSet(Of InfoItems)
    Public Overridable Property InfoItemSichtbarkeitenSet As DbSet(Of InfoItemSichtbarkeiten)
    Public Overridable Property KalenderSet As DbSet(Of Kalender)
    Public Overridable Property KompetenzanforderungenSet As DbSet(Of Kompetenzanforderungen)
    Public Overridable Property KontaktdatenSet As DbSet(Of Kontaktdaten)
    Public Overridable Property LänderSet As DbSet(Of Länder)
    Public Overridable Property LayoutsSet As DbSet(Of Layouts)
    Public Overridable Property MitarbeiterKategorienSet As DbSet(Of MitarbeiterKategorien)
    Public Overridable Property NachrichtenSet As DbSet(Of Nachrichten)
    Public Overridable Property NachrichtenempfängerSet As DbSet(Of Nachrichtenempfänger)
    Public Overridable Property NachrichtenLesevermerkeSet As DbSet(Of NachrichtenLesevermerke)
    Public Overridable Property NotizenSet As DbSet(Of Notizen)
    Public Overridable Property PartnerSet As DbSet(Of Partner)
    Public Overridable Property PrintMitarbeiterPlanSet As DbSet(Of PrintMitarbeiterPlan)
    Public Overridable Property ReservierungsToDosSet As DbSet(Of ReservierungsToDos)
    Public Overridable Property RückblickeSet As DbSet(Of Rückblicke)
    Public Overridable Property SchemenSet As DbSet(Of Schemen)
    Public Overridable Property StandardbedarfeSet As DbSet(Of Standardbedarfe)
    Public Overridable Property StandardbedarfeDetailsSet As DbSet(Of StandardbedarfeDetails)
    Public Overridable Property StandardbedarfsfilterAnforderungenSet As DbSet(Of StandardbedarfsfilterAnforderungen)
    Public Overridable Property StandardbedarfsfilterSondertageSet As DbSet(Of StandardbedarfsfilterSondertage)
    Public Overridable Property StandardbedarfsfilterTagesdatenSet As DbSet(Of StandardbedarfsfilterTagesdaten)
    Public Overridable Property StandardbedarfsfilterTagesinformationenSet As DbSet(Of StandardbedarfsfilterTagesinformationen)
    Public Overridable Property StandardbedarfsfilterZeiträumeSet As DbSet(Of StandardbedarfsfilterZeiträume)
    Public Overridable Property StimmenSet As DbSet(Of Stimmen)
    Public Overridable Property TauschHistorieSet As DbSet(Of TauschHistorie)
    Public Overridable Property UmsatzVorcastsSet As DbSet(Of UmsatzVorcasts)
    Public Overridable Property VerbindungenSet As DbSet(Of Verbindungen)
    Public Overridable Property VornamenSet As DbSet(Of Vornamen)
    Public Overridable Property WetteraccountSet As DbSet(Of Wetteraccount)
    Public Overridable Property WetterdatenSet As DbSet(Of Wetterdaten)
    Public Overridable Property WettertypenSet As DbSet(Of Wettertypen)
    Public Overridable Property ZeitenSet As DbSet(Of Zeiten)
    Public Overridable Property ZeitraumUmsätzeSet As DbSet(Of ZeitraumUmsätze)
    Public Overridable Property ZeitraumUmsätzeArtikelSet As DbSet(Of ZeitraumUmsätzeArtikel)
    Public Overridable Property ZeitraumUmsätzeBedienerSet As DbSet(Of ZeitraumUmsätzeBediener)
    Public Overridable Property ZeitraumUmsätzeHauptgruppenSet As DbSet(Of ZeitraumUmsätzeHauptgruppen)
    Public Overridable Property ZeitraumUmsätzeHauptkategorienSet As DbSet(Of ZeitraumUmsätzeHauptkategorien)
    Public Overridable Property ZeitraumUmsätzeKassenSet As DbSet(Of ZeitraumUmsätzeKassen)
    Public Overridable Property ZeitraumUmsätzeKategorienSet As DbSet(Of ZeitraumUmsätzeKategorien)
    Public Overridable Property ZeitraumUmsätzeKostenstellenSet As DbSet(Of ZeitraumUmsätzeKostenstellen)
    Public Overridable Property ZeitraumUmsätzeProtelKontenSet As DbSet(Of ZeitraumUmsätzeProtelKonten)
    Public Overridable Property ZeitraumUmsätzeRäumeSet As DbSet(Of ZeitraumUmsätzeRäume)
    Public Overridable Property ZeitraumUmsätzeRaumGruppenSet As DbSet(Of ZeitraumUmsätzeRaumGruppen)
    Public Overridable Property ZeitraumUmsätzeRaumKategorienSet As DbSet(Of ZeitraumUmsätzeRaumKategorien)
    Public Overridable Property ZeitraumUmsätzeReservierungenSet As DbSet(Of ZeitraumUmsätzeReservierungen)
    Public Overridable Property ZeitraumUmsätzeTischeSet As DbSet(Of ZeitraumUmsätzeTische)
    Public Overridable Property ZeitraumUmsätzeWährungenSet As DbSet(Of ZeitraumUmsätzeWährungen)
    Public Overridable Property ZeitraumUmsätzeWarengruppenSet As DbSet(Of ZeitraumUmsätzeWarengruppen)
    Public Overridable Property ZeitraumUmsätzeZahlwegeSet As DbSet(Of ZeitraumUmsätzeZahlwege)
    Public Overridable Property ZeitraumUmsätzeMatchingSet As DbSet(Of ZeitraumUmsätzeMatching)
    Public Overridable Property ADR_BeschäftigungenSTDatenSet As DbSet(Of ADR_BeschäftigungenSTDaten)
    Public Overridable Property ADR_BeschäftigungenSVDatenSet As DbSet(Of ADR_BeschäftigungenSVDaten)
    Public Overridable Property ADR_LoginCodesSet As DbSet(Of ADR_LoginCodes)
    ''' <summary>
    ''' Named exactly like its entity type, without the Set suffix most properties carry, so queries
    ''' must use this name. The same holds for a few other sets below, such as ADR_Monatsdaten,
    ''' FST_Öffnungstage, ADR_Lehrjahre and Anforderungen.
    ''' </summary>
    Public Overridable Property ModulInfo As DbSet(Of ModulInfo)
    Public Overridable Property GruppenSet As DbSet(Of Gruppen)
    Public Overridable Property KategorienSet As DbSet(Of Kategorien)
    Public Overridable Property TypenSet As DbSet(Of Typen)
    Public Overridable Property DurchführungsantwortenSet As DbSet(Of Durchführungsantworten)
    Public Overridable Property FragebogenBilderSet As DbSet(Of FragebogenBilder)
    Public Overridable Property FragebogenDurchführungenSet As DbSet(Of FragebogenDurchführungen)
    Public Overridable Property FragebogenZuordnungenSet As DbSet(Of FragebogenZuordnungen)
    Public Overridable Property NeigungsmodelleSet As DbSet(Of Neigungsmodelle)
    Public Overridable Property NeigungssektorenSet As DbSet(Of Neigungssektoren)
    Public Overridable Property NeigungssektorenZuordnungenSet As DbSet(Of NeigungssektorenZuordnungen)
    Public Overridable Property ZeiträumeSet As DbSet(Of Zeiträume)
    Public Overridable Property RepeatsSet As DbSet(Of Repeats)
    Public Overridable Property TaskDocsSet As DbSet(Of TaskDocs)
    Public Overridable Property TaskGoalsSet As DbSet(Of TaskGoals)
    Public Overridable Property TaskKontexteSet As DbSet(Of TaskKontexte)
    Public Overridable Property TaskSetsSet As DbSet(Of TaskSets)
    Public Overridable Property TaskTagsSet As DbSet(Of TaskTags)
    Public Overridable Property TerminFremdteilnehmerSet As DbSet(Of TerminFremdteilnehmer)
    Public Overridable Property TerminTeilnehmerSet As DbSet(Of TerminTeilnehmer)
    Public Overridable Property TerminTopsSet As DbSet(Of TerminTops)
    Public Overridable Property KundenherkünfteSet As DbSet(Of Kundenherkünfte)
    Public Overridable Property KundenSMSInfoSet As DbSet(Of KundenSMSInfo)
    Public Overridable Property ReservierteRessourcenSet As DbSet(Of ReservierteRessourcen)
    Public Overridable Property ReservierteRessourcenPläneSet As DbSet(Of ReservierteRessourcenPläne)
    Public Overridable Property ReservierungsBearbeiterSet As DbSet(Of ReservierungsBearbeiter)
    Public Overridable Property ReservierungshistorieSet As DbSet(Of Reservierungshistorie)
    Public Overridable Property RessourcenSet As DbSet(Of Ressourcen)
    Public Overridable Property RessourcenBereicheSet As DbSet(Of RessourcenBereiche)
    Public Overridable Property RessourcenPläneSet As DbSet(Of RessourcenPläne)
    Public Overridable Property RessourcenPlanRessourcenSet As DbSet(Of RessourcenPlanRessourcen)
    Public Overridable Property RessourcenSichtbarkeitenSet As DbSet(Of RessourcenSichtbarkeiten)
    Public Overridable Property RessourceTypenSet As DbSet(Of RessourceTypen)
    Public Overridable Property FST_InfotypenZuordnungenSet As DbSet(Of FST_InfotypenZuordnungen)
    Public Overridable Property ReservierteRäumeSet As DbSet(Of ReservierteRäume)
    Public Overridable Property FST_ProjekteSet As DbSet(Of FST_Projekte)
    Public Overridable Property BerufeSet As DbSet(Of Berufe)
    Public Overridable Property BerufZuordnungenSet As DbSet(Of BerufZuordnungen)
    Public Overridable Property AusschreibungenSet As DbSet(Of Ausschreibungen)
    Public Overridable Property AusschreibungsBeschreibungenSet As DbSet(Of AusschreibungsBeschreibungen)
    Public Overridable Property BeschreibungenSet As DbSet(Of Beschreibungen)
    Public Overridable Property BewerberanforderungenSet As DbSet(Of Bewerberanforderungen)
    Public Overridable Property StellenanforderungenSet As DbSet(Of Stellenanforderungen)
    Public Overridable Property StellenfragebögenSet As DbSet(Of Stellenfragebögen)
    Public Overridable Property ADR_HarmonienSet As DbSet(Of ADR_Harmonien)
    Public Overridable Property ADR_InteressenSet As DbSet(Of ADR_Interessen)
    Public Overridable Property FST_FächerSet As DbSet(Of FST_Fächer)
    Public Overridable Property KompetenzpatenSet As DbSet(Of Kompetenzpaten)
    Public Overridable Property LandessprachenSet As DbSet(Of Landessprachen)
    Public Overridable Property SprachenSet As DbSet(Of Sprachen)
    Public Overridable Property BinäreObjekteSet As DbSet(Of BinäreObjekte)
    Public Overridable Property FragenUndAntwortenSet As DbSet(Of FragenUndAntworten)
    Public Overridable Property HistorieneinträgeSet As DbSet(Of Historieneinträge)
    Public Overridable Property SymboleSet As DbSet(Of Symbole)
    Public Overridable Property FragebögenSet As DbSet(Of Fragebögen)
    Public Overridable Property StellenSet As DbSet(Of Stellen)
    Public Overridable Property TagsSet As DbSet(Of Tags)
    Public Overridable Property TerminTasksSet As DbSet(Of TerminTasks)
    Public Overridable Property BewerbungenSet As DbSet(Of Bewerbungen)
    Public Overridable Property AntwortvorlagenModelleSet As DbSet(Of AntwortvorlagenModelle)
    Public Overridable Property ProjektMitgliederSet As DbSet(Of ProjektMitglieder)
    Public Overridable Property FragenSet As DbSet(Of Fragen)
    Public Overridable Property LebensläufeSet As DbSet(Of Lebensläufe)
    ''' <summary>
    ''' The first source searched by GetCityFromPostCode; its Ort values take part in the same union
    ''' as all the others.
    ''' </summary>
    Public Overridable Property LebenslaufStationenSet As DbSet(Of LebenslaufStationen)
    Public Overridable Property ADR_FachnotenSet As DbSet(Of ADR_Fachnoten)
    Public Overridable Property AntwortmöglichkeitenSet As DbSet(Of Antwortmöglichkeiten)
    Public Overridable Property FragebogenErfassungenSet As DbSet(Of FragebogenErfassungen)
    Public Overridable Property EreignisseSet As DbSet(Of Ereignisse)
    ''' <summary>
    ''' The last source in GetCityFromPostCode's union, matched on PLZ like the others.
    ''' </summary>
    Public Overridable Property TermineSet As DbSet(Of Termine)
    Public Overridable Property BewerbereigenschaftenSet As DbSet(Of Bewerbereigenschaften)
    Public Overridable Property ADR_Monatsdaten As DbSet(Of ADR_Monatsdaten)
    Public Overridable Property ADR_VorschüsseSet As DbSet(Of ADR_Vorschüsse)
    Public Overridable Property FST_BenutzerProgrammeSet As DbSet(Of FST_BenutzerProgramme)
    Public Overridable Property ADR_AbrechnungsmodelleSet As DbSet(Of ADR_Abrechnungsmodelle)
    Public Overridable Property TagesumsatzsummenSet As DbSet(Of Tagesumsatzsummen)
    Public Overridable Property StundenumsatzsummenSet As DbSet(Of Stundenumsatzsummen)
    Public Overridable Property FST_Öffnungstage As DbSet(Of FST_Öffnungstage)
    Public Overridable Property FST_TeamsZuordnungenSet As DbSet(Of FST_TeamsZuordnungen)
    Public Overridable Property TaskSetSichtbarkeitenSet As DbSet(Of TaskSetSichtbarkeiten)
    Public Overridable Property TaskSetTasksSet As DbSet(Of TaskSetTasks)
    Public Overridable Property SprintsSet As DbSet(Of Sprints)
    Public Overridable Property SprintteilnehmerSet As DbSet(Of Sprintteilnehmer)
    Public Overridable Property AnsichtenSet As DbSet(Of Ansichten)
    Public Overridable Property ProjektTeamsSet As DbSet(Of ProjektTeams)
    Public Overridable Property ADR_Lehrjahre As DbSet(Of ADR_Lehrjahre)
    Public Overridable Property ADR_ArbeitswegeSet As DbSet(Of ADR_Arbeitswege)
    Public Overridable Property TaskVorlagenSet As DbSet(Of TaskVorlagen)
    Public Overridable Property FST_AnforderungsprofileSet As DbSet(Of FST_Anforderungsprofile)
    Public Overridable Property FST_AnforderungsprofilKompetenzenSet As DbSet(Of FST_AnforderungsprofilKompetenzen)
    Public Overridable Property FST_Abrechnungsmodelle_FehlgründeSet As DbSet(Of FST_Abrechnungsmodelle_Fehlgründe)
    Public Overridable Property ReservierungenSet As DbSet(Of Reservierungen)
    Public Overridable Property AbgeschlosseneTageSet As DbSet(Of AbgeschlosseneTage)
    Public Overridable Property BestandsausgleicheSet As DbSet(Of Bestandsausgleiche)
    Public Overridable Property CockpitElementeSet As DbSet(Of CockpitElemente)
    Public Overridable Property CockpitSpaltenSet As DbSet(Of CockpitSpalten)
    Public Overridable Property GLKontenSet As DbSet(Of GLKonten)
    Public Overridable Property KontenSet As DbSet(Of Konten)
    Public Overridable Property SplittbuchungenSet As DbSet(Of Splittbuchungen)
    Public Overridable Property AnsprechpartnerKontakteSet As DbSet(Of AnsprechpartnerKontakte)
    Public Overridable Property BankverbindungenSet As DbSet(Of Bankverbindungen)
    Public Overridable Property ForderungenSet As DbSet(Of Forderungen)
    Public Overridable Property VertragsobjekteSet As DbSet(Of Vertragsobjekte)
    Public Overridable Property GeldkontenSet As DbSet(Of Geldkonten)
    Public Overridable Property BesondereTageSet As DbSet(Of BesondereTage)
    Public Overridable Property PlanzahlenSet As DbSet(Of Planzahlen)
    Public Overridable Property PlanzahlenTageSet As DbSet(Of PlanzahlenTage)
    Public Overridable Property TerminalternativenSet As DbSet(Of Terminalternativen)
    Public Overridable Property TerminVotingsSet As DbSet(Of TerminVotings)
    Public Overridable Property ADR_AktendokumenteSet As DbSet(Of ADR_Aktendokumente)
    ''' <summary>
    ''' Searched by GetCityFromPostCode together with KundenbetriebeSet and KundenfirmenSet further
    ''' down.
    ''' </summary>
    Public Overridable Property KundenSet As DbSet(Of Kunden)
    ''' <summary>
    ''' Also searched by GetCityFromPostCode, between FST_OrganisationenSet and KundenSet in its
    ''' union.
    ''' </summary>
    Public Overridable Property AnsprechpartnerSet As DbSet(Of Ansprechpartner)
    Public Overridable Property BranchenSet As DbSet(Of Branchen)
    Public Overridable Property KundenaktionenSet As DbSet(Of Kundenaktionen)
    Public Overridable Property KundenTeilnahmenSet As DbSet(Of KundenTeilnahmen)
    Public Overridable Property KundenKontaktaufnahmenSet As DbSet(Of KundenKontaktaufnahmen)
    Public Overridable Property TaskKundenSet As DbSet(Of TaskKunden)
    Public Overridable Property EinstellungenSet As DbSet(Of Einstellungen)
    Public Overridable Property TaskVorlagenActionsSet As DbSet(Of TaskVorlagenActions)
    Public Overridable Property TaskActionsSet As DbSet(Of TaskActions)
    Public Overridable Property TaskVorlagenSichtbarkeitenSet As DbSet(Of TaskVorlagenSichtbarkeiten)
    Public Overridable Property SyncMastersSet As DbSet(Of SyncMasters)
    Public Overridable Property SystemSqlServerSet As DbSet(Of SystemSqlServer)
    Public Overridable Property SystemUserSet As DbSet(Of SystemUser)
    Public Overridable Property SystemZugangSet As DbSet(Of SystemZugang)
    Public Overridable Property SystemInfosSet As DbSet(Of SystemInfo)
    Public Overridable Property SystemSyncClientSet As DbSet(Of SystemSyncClient)
    Public Overridable Property KundenbetriebeSet As DbSet(Of Kundenbetriebe)
    Public Overridable Property KundenfirmenSet As DbSet(Of Kundenfirmen)
    Public Overridable Property FST_VertragsartikelSet As DbSet(Of FST_Vertragsartikel)
    Public Overridable Property ADR_FamilienmitgliederSet As DbSet(Of ADR_Familienmitglieder)
    Public Overridable Property KundenpartnerSet As DbSet(Of Kundenpartner)
    Public Overridable Property ADR_FamilienmitgliedPropertiesSet As DbSet(Of ADR_FamilienmitgliedProperties)
    Public Overridable Property NotenSet As DbSet(Of Noten)
    Public Overridable Property NotenartenSet As DbSet(Of Notenarten)
    Public Overridable Property ProContrasSet As DbSet(Of ProContras)
    Public Overridable Property ProtokolleSet As DbSet(Of Protokolle)
    Public Overridable Property TerminKundenTeilnehmerSet As DbSet(Of TerminKundenTeilnehmer)
    Public Overridable Property EventTeilnehmerSet As DbSet(Of EventTeilnehmer)
    Public Overridable Property FremdteilnehmerSet As DbSet(Of Fremdteilnehmer)
    Public Overridable Property TerminabstimmungOptionenSet As DbSet(Of TerminabstimmungOptionen)
    Public Overridable Property TerminabstimmungStimmenSet As DbSet(Of TerminabstimmungStimmen)
    Public Overridable Property PrintStylesSet As DbSet(Of PrintStyles)
    Public Overridable Property LizenzschlüsselSet As DbSet(Of Lizenzschlüssel)
    Public Overridable Property LizenzeinträgeSet As DbSet(Of Lizenzeinträge)
    Public Overridable Property KundenprojekteSet As DbSet(Of Kundenprojekte)
    Public Overridable Property VorgangspositionenSet As DbSet(Of Vorgangspositionen)
    Public Overridable Property TokensSet As DbSet(Of Tokens)
    Public Overridable Property KundensichtbarkeitenSet As DbSet(Of Kundensichtbarkeiten)
    ''' <summary>
    ''' Joined by GetEmploymentName on MitarbeiterUID to supply the Rufname, and searched by
    ''' GetCityFromPostCode on PLZ. A rename here therefore affects both helpers.
    ''' </summary>
    Public Overridable Property ADRSet As DbSet(Of ADR)
    Public Overridable Property SystemOrdnerSet As DbSet(Of SystemOrdner)
    Public Overridable Property TageskompetenzenVorlagensetsSet As DbSet(Of TageskompetenzenVorlagensets)
    Public Overridable Property TageskompetenzvorlagenSet As DbSet(Of Tageskompetenzvorlagen)
    Public Overridable Property KundenprojektpartnerSet As DbSet(Of Kundenprojektpartner)
    Public Overridable Property VersandinfosSet As DbSet(Of Versandinfos)
    Public Overridable Property PersonenSet As DbSet(Of Personen)
    Public Overridable Property MailsSet As DbSet(Of Mails)
    Public Overridable Property PersonenteilnahmenSet As DbSet(Of Personenteilnahmen)
    Public Overridable Property PersonenverbindungenSet As DbSet(Of Personenverbindungen)
    Public Overridable Property AntwortmodelleSet As DbSet(Of Antwortmodelle)
    Public Overridable Property AntwortoptionenSet As DbSet(Of Antwortoptionen)
    Public Overridable Property PostAntwortenSet As DbSet(Of PostAntworten)
    Public Overridable Property PostEventsSet As DbSet(Of PostEvents)
    Public Overridable Property PostFehlzeitenSet As DbSet(Of PostFehlzeiten)
    Public Overridable Property PostLesevermerkeSet As DbSet(Of PostLesevermerke)
    Public Overridable Property PostPläneSet As DbSet(Of PostPläne)
    Public Overridable Property PostsSet As DbSet(Of Posts)
    Public Overridable Property PostTermineSet As DbSet(Of PostTermine)
    Public Overridable Property PostZeitenSet As DbSet(Of PostZeiten)
    Public Overridable Property ADR_VertretungenSet As DbSet(Of ADR_Vertretungen)
    Public Overridable Property SeriennummernSet As DbSet(Of Seriennummern)
    Public Overridable Property MailsLesevermerkeSet As DbSet(Of MailsLesevermerke)
    Public Overridable Property TageskompetenzanforderungenSet As DbSet(Of Tageskompetenzanforderungen)
    Public Overridable Property FragebogenZeitpunkteSet As DbSet(Of FragebogenZeitpunkte)
    Public Overridable Property KundenprojektteilnehmerSet As DbSet(Of Kundenprojektteilnehmer)
    Public Overridable Property ADR_RollenSet As DbSet(Of ADR_Rollen)
    Public Overridable Property FST_MitarbeiterrollenSet As DbSet(Of FST_Mitarbeiterrollen)
    Public Overridable Property FST_MitarbeiterrollenRechteSet As DbSet(Of FST_MitarbeiterrollenRechte)
    Public Overridable Property AntwortvorlagenSet As DbSet(Of Antwortvorlagen)
    Public Overridable Property StatuswerteSet As DbSet(Of Statuswerte)
    Public Overridable Property FST_BenutzerMailRechteSet As DbSet(Of FST_BenutzerMailRechte)
    Public Overridable Property FST_BenutzerMailStandardsSet As DbSet(Of FST_BenutzerMailStandards)
    Public Overridable Property MahnartenSet As DbSet(Of Mahnarten)
    Public Overridable Property MahnungenSet As DbSet(Of Mahnungen)
    ''' <summary>
    ''' Searched by GetCityFromPostCode right after ADRSet.
    ''' </summary>
    Public Overridable Property LocationsSet As DbSet(Of Locations)
    Public Overridable Property KundenprojektEventsSet As DbSet(Of KundenprojektEvents)
    Public Overridable Property AutoanlagenSet As DbSet(Of Autoanlagen)
    Public Overridable Property BuchungenSet As DbSet(Of Buchungen)
    Public Overridable Property VorgängeSet As DbSet(Of Vorgänge)
    Public Overridable Property VorgangsSetsSet As DbSet(Of VorgangsSets)
    Public Overridable Property BasisartikelSet As DbSet(Of Basisartikel)
    Public Overridable Property VorgangsartikelSet As DbSet(Of Vorgangsartikel)
    Public Overridable Property ADR_PräsenzenSet As DbSet(Of ADR_Präsenzen)
    Public Overridable Property VerträgeSet As DbSet(Of Verträge)
    Public Overridable Property Anforderungen As DbSet(Of Anforderungen)
    Public Overridable Property PläneSet As DbSet(Of Pläne)
    Public Overridable Property TaskVersionInfoSet As DbSet(Of TaskVersionInfo)
    Public Overridable Property TerminabstimmungenSet As DbSet(Of Terminabstimmungen)
    Public Overridable Property SystemProgrammeSet As DbSet(Of SystemProgramme)
    Public Overridable Property SollbedarfeSet As DbSet(Of Sollbedarfe)
    Public Overridable Property SollbedarfKompetenzbedarfeSet As DbSet(Of SollbedarfKompetenzbedarfe)
    Public Overridable Property EinsatzübernahmenSet As DbSet(Of Einsatzübernahmen)
    Public Overridable Property BasisordnerSet As DbSet(Of Basisordner)
    Public Overridable Property StandardSmartdocEreignisseSet As DbSet(Of StandardSmartdocEreignisse)
    Public Overridable Property BasisordnerStandardZuweisungenSet As DbSet(Of BasisordnerStandardZuweisungen)
    Public Overridable Property StandardSmartdocsSet As DbSet(Of StandardSmartdocs)
    Public Overridable Property BuchungsvorlagenSet As DbSet(Of Buchungsvorlagen)
    Public Overridable Property BuchungsvorlagenElementeSet As DbSet(Of BuchungsvorlagenElemente)
    Public Overridable Property NebenkassenSet As DbSet(Of Nebenkassen)
    Public Overridable Property TagesstückelungEinheitenSet As DbSet(Of TagesstückelungEinheiten)
    Public Overridable Property TagesstückelungenSet As DbSet(Of Tagesstückelungen)
    Public Overridable Property LesevermerkeSet As DbSet(Of Lesevermerke)
    Public Overridable Property TasksSet As DbSet(Of Tasks)
    Public Overridable Property PinsSet As DbSet(Of Pins)
    ''' <summary>
    ''' Buckets, BucketSetBuckets, BucketSets, Signaturen and SignaturStandards are named like their
    ''' entity types, without the Set suffix.
    ''' </summary>
    Public Overridable Property Buckets As DbSet(Of Buckets)
    Public Overridable Property BucketSetBuckets As DbSet(Of BucketSetBuckets)
    Public Overridable Property BucketSets As DbSet(Of BucketSets)
    Public Overridable Property Signaturen As DbSet(Of Signaturen)
    Public Overridable Property SignaturStandards As DbSet(Of SignaturStandards)
    Public Overridable Property StickerSet As DbSet(Of Sticker)
    Public Overridable Property NotificationsProtokolleSet As DbSet(Of NotificationsProtokolle)
    Public Overridable Property AnhängeSet As DbSet(Of Anhänge)
    Public Overridable Property StickerLinksSet As DbSet(Of StickerLinks)
    Public Overridable Property EmpfängerSet As DbSet(Of Empfänger)
    Public Overridable Property ErinnerungenSet As DbSet(Of Erinnerungen)
    Public Overridable Property SimpleListsSet As DbSet(Of SimpleLists)
    Public Overridable Property SimpleListItemsSet As DbSet(Of SimpleListItems)
    Public Overridable Property FST_Abrechnungsmodelle_StandardzuweisungenSet As DbSet(Of FST_Abrechnungsmodelle_Standardzuweisungen)
    Public Overridable Property View_ZeitkontoTagesbewegungenSet As DbSet(Of View_ZeitkontoTagesbewegungen)
    Public Overridable Property EventbearbeiterSet As DbSet(Of Eventbearbeiter)
    Public Overridable Property GruppenKategorienSet As DbSet(Of GruppenKategorien)
    Public Overridable Property UrlaubssperrenSet As DbSet(Of Urlaubssperren)
    Public Overridable Property UrlaubssperrenzuweisungenSet As DbSet(Of Urlaubssperrenzuweisungen)
    Public Overridable Property AbrechnungsläufeSet As DbSet(Of Abrechnungsläufe)
    Public Overridable Property AbrechnungsquellenSet As DbSet(Of Abrechnungsquellen)
    Public Overridable Property FST_Abrechnungsmodelle_KontenSet As DbSet(Of FST_Abrechnungsmodelle_Konten)
    Public Overridable Property ZuschlagsgruppenSet As DbSet(Of Zuschlagsgruppen)
    Public Overridable Property ADR_Zeiten_LeistungenSet As DbSet(Of ADR_Zeiten_Leistungen)
    Public Overridable Property FST_AbrechnungsmodelleSet As DbSet(Of FST_Abrechnungsmodelle)
    Public Overridable Property FST_Abrechnungsmodelle_TypenSet As DbSet(Of FST_Abrechnungsmodelle_Typen)
    Public Overridable Property AbrechnungenSet As DbSet(Of Abrechnungen)
    Public Overridable Property DienstfahrtTeilnehmerSet As DbSet(Of DienstfahrtTeilnehmer)
    Public Overridable Property TeilnehmerUnterkünfteSet As DbSet(Of TeilnehmerUnterkünfte)
    Public Overridable Property DienstfahrtenSet As DbSet(Of Dienstfahrten)
    Public Overridable Property ADR_LohndatenSet As DbSet(Of ADR_Lohndaten)
    Public Overridable Property ADR_BehinderungsgradeSet As DbSet(Of ADR_Behinderungsgrade)
    Public Overridable Property AdressenSet As DbSet(Of Adressen)
    Public Overridable Property KontaktwegeSet As DbSet(Of Kontaktwege)
    Public Overridable Property EventlocationsSet As DbSet(Of Eventlocations)
    Public Overridable Property EventsSet As DbSet(Of Events)
    Public Overridable Property RäumeSet As DbSet(Of Räume)
    Public Overridable Property RaumkonditionenSet As DbSet(Of Raumkonditionen)
    Public Overridable Property RaumreservierungsTischpläneSet As DbSet(Of RaumreservierungsTischpläne)
    Public Overridable Property TischpläneSet As DbSet(Of Tischpläne)
    Public Overridable Property FST_LohnartenSet As DbSet(Of FST_Lohnarten)
    Public Overridable Property FST_LohnartenVorgabenSet As DbSet(Of FST_LohnartenVorgaben)
    Public Overridable Property FST_UrlaubsvorgabenSet As DbSet(Of FST_Urlaubsvorgaben)
    Public Overridable Property RaumreservierungenSet As DbSet(Of Raumreservierungen)
    Public Overridable Property EventFunctionsSet As DbSet(Of EventFunctions)
    Public Overridable Property MapMarkerSet As DbSet(Of MapMarker)
    Public Overridable Property ADR_VerfügbarkeitenSet As DbSet(Of ADR_Verfügbarkeiten)
    Public Overridable Property ADR_FavoritenSet As DbSet(Of ADR_Favoriten)
    Public Overridable Property FST_TerminalsSet As DbSet(Of FST_Terminals)
    Public Overridable Property BudgetsSet As DbSet(Of Budgets)
    Public Overridable Property SichtbarkeitenSet As DbSet(Of Sichtbarkeiten)
    Public Overridable Property ADR_EinsetzbarkeitstageSet As DbSet(Of ADR_Einsetzbarkeitstage)
    Public Overridable Property ADR_RechteSet As DbSet(Of ADR_Rechte)
    Public Overridable Property FST_Mitarbeiterrollen_StandardzuweisungenSet As DbSet(Of FST_Mitarbeiterrollen_Standardzuweisungen)
    Public Overridable Property FST_TätigkeitspreiseSet As DbSet(Of FST_Tätigkeitspreise)
    Public Overridable Property LohnbestandteilStapelSet As DbSet(Of LohnbestandteilStapel)
    Public Overridable Property LohnbestandteilStapelBestandteileSet As DbSet(Of LohnbestandteilStapelBestandteile)
    Public Overridable Property ADR_ArbeitsregelungenSet As DbSet(Of ADR_Arbeitsregelungen)
    Public Overridable Property KonnektorenSet As DbSet(Of Konnektoren)
    Public Overridable Property KontoGeldkontenSet As DbSet(Of KontoGeldkonten)
    Public Overridable Property StandardGeldkontenSet As DbSet(Of StandardGeldkonten)
    Public Overridable Property ObjektScoresSet As DbSet(Of ObjektScores)
    Public Overridable Property ScoreCardsSet As DbSet(Of ScoreCards)
    Public Overridable Property ScoreCardTypenSet As DbSet(Of ScoreCardTypen)
    Public Overridable Property ScoretypenSet As DbSet(Of Scoretypen)
    Public Overridable Property AbhängigkeitenSet As DbSet(Of Abhängigkeiten)
    Public Overridable Property ObjektTeilnehmerSet As DbSet(Of ObjektTeilnehmer)
    Public Overridable Property AufgabenmappenSet As DbSet(Of Aufgabenmappen)
    Public Overridable Property GoalzuweisungenSet As DbSet(Of Goalzuweisungen)
    Public Overridable Property RoadmapsSet As DbSet(Of Roadmaps)
    Public Overridable Property EpicsSet As DbSet(Of Epics)
    Public Overridable Property FST_Abrechnungsmodelle_AbschlussberechnungenSet As DbSet(Of FST_Abrechnungsmodelle_Abschlussberechnungen)
    Public Overridable Property FST_Abrechnungsmodelle_ModellartenSet As DbSet(Of FST_Abrechnungsmodelle_Modellarten)
    Public Overridable Property FST_Abrechnungsmodelle_ExportoptionenSet As DbSet(Of FST_Abrechnungsmodelle_Exportoptionen)
    Public Overridable Property KassenbuchMatchingsSet As DbSet(Of KassenbuchMatchings)
    Public Overridable Property LohnbestandteileSet As DbSet(Of Lohnbestandteile)
    Public Overridable Property LohnbestandteilZahlungstermineSet As DbSet(Of LohnbestandteilZahlungstermine)
    Public Overridable Property ADR_LohnbestandteileSet As DbSet(Of ADR_Lohnbestandteile)
    ''' <summary>
    ''' Like every set here, changes made through it are written only by SaveChanges or
    ''' SaveChangesWithValidation above, together with all other pending changes of the same context
    ''' instance.
    ''' </summary>
    Public Overridable Property FST_Abrechnungsmodelle_LohnbestandteileSet As DbSet(Of FST_Abrechnungsmodelle_Lohnbestandteile)

#End Region

End Class
