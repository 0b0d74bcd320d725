Imports HumanResourcesEnums
Namespace Cashbook

    ''' <summary>
    ''' Plain data holder for one booking account. Besides its own columns it carries copied display
    ''' data for the linked category, day report group, default employment, Lorvator account,
    ''' group and symbol. Setting one of the nullable UID keys does not refresh the matching name,
    ''' color or sort fields, so whoever fills the account must set key and display fields together.
    ''' A Nothing key alongside filled display fields is not prevented here. The class does not
    ''' inherit NotifierObject, so bound views see no change when a property is set. DefaultAmount
    ''' and Tax are Single, so a value such as 0.1 is held only approximately; convert explicitly
    ''' when combining them with Decimal amounts.
    ''' </summary>
    Public Class BookingAccount


        ''' <summary>
        ''' AccountUID
        ''' </summary>
        ''' <value>
        ''' The account uid.
        ''' </value>
        Public Property AccountUID As Guid

        ''' <summary>
        ''' CompanyUID 
        ''' </summary>
        ''' <value>
        ''' The company uid.
        ''' </value>
        Public Property CompanyUID As Guid

        ''' <summary>
        ''' AccountNumber
        ''' </summary>
        ''' <value>
        ''' The account number.
        ''' </value>
        Public Property AccountNumber As Integer

        ''' <summary>
        ''' Backgroundcolor
        ''' </summary>
        ''' <value>
        ''' The color.
        ''' </value>
        Public Property Color As Integer

        ''' <summary>
        ''' DATEVAccountNumber
        ''' </summary>
        ''' <value>
        ''' The datev account.
        ''' </value>
        Public Property DATEVAccount As Integer

        ''' <summary>
        ''' DATEVTaxKey
        ''' </summary>
        ''' <value>
        ''' The datev tax key.
        ''' </value>
        Public Property DATEVTaxKey As Integer

        ''' <summary>
        ''' Gets or sets the day evaluation.
        ''' </summary>
        ''' <value>
        ''' The day evaluation.
        ''' </value>
        Public Property DayEvaluation As KontoTageslosungen

        ''' <summary>
        ''' DefaultAmount
        ''' </summary>
        ''' <value>
        ''' The default amount.
        ''' </value>
        Public Property DefaultAmount As Single

        ''' <summary>
        ''' DefaultBookingType
        ''' </summary>
        ''' <value>
        ''' The default type.
        ''' </value>
        Public Property DefaultType As BuchungsTypen

        ''' <summary>
        ''' Auswertungsberücksichtigung
        ''' Gibt an, ob in der Kasse, der Bilanz, etc. ausgewertet wird
        ''' </summary>
        ''' <value>
        ''' The type of the evaluation.
        ''' </value>
        Public Property EvaluationType As Auswertungsberücksichtigungen

        ''' <summary>
        ''' Erweiterte, externe Id
        ''' </summary>
        ''' <value>
        ''' The export identifier.
        ''' </value>
        Public Property ExportId As Integer

        ''' <summary>
        ''' Gets/sets the import id.
        ''' </summary>
        ''' <value>
        ''' The import identifier.
        ''' </value>
        Public Property ImportId As Integer

        ''' <summary>
        ''' Checks if account is active.
        ''' </summary>
        ''' <value>
        ''' <c>true</c> if this instance is active; otherwise, <c>false</c>.
        ''' </value>
        Public Property IsActive As Boolean

        ''' <summary>
        ''' Name
        ''' </summary>
        ''' <value>
        ''' The name.
        ''' </value>
        Public Property Name As String

        ''' <summary>
        ''' Kurzname
        ''' </summary>
        ''' <value>
        ''' The shortname.
        ''' </value>
        Public Property Shortname As String

        ''' <summary>
        ''' Sortierwert
        ''' </summary>
        ''' <value>
        ''' The sort identifier.
        ''' </value>
        Public Property SortId As Integer

        ''' <summary>
        ''' Gets/sets the tax.
        ''' </summary>
        ''' <value>
        ''' The tax.
        ''' </value>
        Public Property Tax As Single

        ''' <summary>
        ''' SteuerKonto 
        ''' </summary>
        ''' <value>
        ''' The tax account.
        ''' </value>
        Public Property TaxAccount As Integer

        ''' <summary>
        ''' Gets/sets the time series object.
        ''' </summary>
        ''' <value>
        ''' The time series object.
        ''' </value>
        Public Property TimeSeriesObject As Integer

        ''' <summary>
        ''' Sichtbarkeitslevel
        ''' </summary>
        ''' <value>
        ''' The visibility level.
        ''' </value>
        Public Property VisibilityLevel As Sichtbarkeitslevel


        ''' <summary>
        ''' Gets the full name.
        ''' </summary>
        ''' <value>
        ''' The full name.
        ''' </value>
        Public ReadOnly Property FullName As String
            Get
                ' Built on every read and never cached, so it always reflects the current
                ' AccountNumber and Name, though no change notification is raised for it. Example:
                ' AccountNumber 1200 and Name "Cash" give "1200 - Cash". String.Format writes a
                ' Nothing Name as an empty string, giving "1200 - ", and an unset AccountNumber
                ' still shows as "0 - Cash", so the result is never empty. The default integer
                ' format adds no group separators, so 10000 appears as "10000".
                Return String.Format("{0} - {1}", AccountNumber, Name)
            End Get
        End Property

        ''' <summary>
        ''' Gets/sets the category ( color ).
        ''' </summary>
        ''' <value>
        ''' The category color.
        ''' </value>
        'tKontokategorien
        Public Property CategoryColor As Integer

        ''' <summary>
        ''' name of category
        ''' </summary>
        ''' <value>
        ''' The name of the category.
        ''' </value>
        Public Property CategoryName As String

        ''' <summary>
        ''' short name of category
        ''' </summary>
        ''' <value>
        ''' The category short name.
        ''' </value>
        Public Property CategoryShortName As String

        ''' <summary>
        ''' sortid of category.
        ''' </summary>
        ''' <value>
        ''' The category sort identifier.
        ''' </value>
        Public Property CategorySortId As Integer

        ''' <summary>
        ''' Foreign key Kontokategorie
        ''' </summary>
        ''' <value>
        ''' The category uid.
        ''' </value>
        Public Property CategoryUID As Guid?

        ''' <summary>
        ''' Foreign key TageslosungsGruppe
        ''' </summary>
        ''' <value>
        ''' The day report group uid.
        ''' </value>
        'tTageslosungsGruppen
        Public Property DayReportGroupUID As Guid?

        ''' <summary>
        ''' Gets/sets the color of the daytotalgroup.
        ''' </summary>
        ''' <value>
        ''' The color of the day report group.
        ''' </value>
        Public Property DayReportGroupColor As Integer

        ''' <summary>
        ''' Gets/sets the name of the daytotalgroup.
        ''' </summary>
        ''' <value>
        ''' The name of the day report group.
        ''' </value>
        Public Property DayReportGroupName As String

        ''' <summary>
        ''' Gets/sets the sort id of the daytotal group.
        ''' </summary>
        ''' <value>
        ''' The day report group sort identifier.
        ''' </value>
        Public Property DayReportGroupSortId As Integer

        ''' <summary>
        ''' Foreign key for default employee
        ''' </summary>
        ''' <value>
        ''' The default employment uid.
        ''' </value>
        'tTeilnehmer
        Public Property DefaultEmploymentUID As Guid?

        ''' <summary>
        ''' Gets/sets the name of the default employee.
        ''' </summary>
        ''' <value>
        ''' The name of the default employment.
        ''' </value>
        Public Property DefaultEmploymentName As String

        ''' <summary>
        ''' Foreign key to Lorvator.Accounts
        ''' </summary>
        ''' <value>
        ''' The lorvator account identifier.
        ''' </value>
        'tLohnarten
        Public Property LorvatorAccountId As Guid?

        ''' <summary>
        ''' Gets/sets the Backgroundcolor of the wagetype.
        ''' </summary>
        ''' <value>
        ''' The color of the lorvator account.
        ''' </value>
        Public Property LorvatorAccountColor As Integer

        ''' <summary>
        ''' Gets/sets the name of the wagetype.
        ''' </summary>
        ''' <value>
        ''' The name of the lorvator account.
        ''' </value>
        Public Property LorvatorAccountName As String

        ''' <summary>
        ''' Gets the category name of the lorvatoraccount.
        ''' </summary>
        ''' <value>
        ''' The name of the lorvator account category.
        ''' </value>
        Public Property LorvatorAccountCategoryName As String

        ''' <summary>
        ''' Gets the group name of the lorvatoraccount.
        ''' </summary>
        ''' <value>
        ''' The name of the lorvator account group.
        ''' </value>
        Public Property LorvatorAccountGroupName As String

        ''' <summary>
        ''' Gets/sets the groupcolor.
        ''' </summary>
        ''' <value>
        ''' The color of the group.
        ''' </value>
        'tKontengruppen
        Public Property GroupColor As Integer

        ''' <summary>
        ''' name of group
        ''' </summary>
        ''' <value>
        ''' The name of the group.
        ''' </value>
        Public Property GroupName As String

        ''' <summary>
        ''' Kurzname der Group
        ''' </summary>
        ''' <value>
        ''' The name of the group short.
        ''' </value>
        Public Property GroupShortName As String

        ''' <summary>
        ''' Sortierfeld der Group
        ''' </summary>
        ''' <value>
        ''' The group sort identifier.
        ''' </value>
        Public Property GroupSortId As Integer

        ''' <summary>
        ''' Gets or sets the group uid.
        ''' </summary>
        ''' <value>
        ''' The group uid.
        ''' </value>
        Public Property GroupUID As Guid?

        ''' <summary>
        ''' Foreign key to symbols table.
        ''' </summary>
        ''' <value>
        ''' The symbol uid.
        ''' </value>
        Public Property SymbolUID As Guid?

        ''' <summary>
        ''' The symbolBytes.
        ''' </summary>
        ''' <value>
        ''' The symbol.
        ''' </value>
        Public Property Symbol As Byte()
    End Class

End Namespace
