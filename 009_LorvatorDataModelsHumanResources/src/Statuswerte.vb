''' <summary>
''' Holds one configurable status value record, the sets of related records that point to it, hotkey
''' modifier flags, and lookup lists of built-in status codes. The constructor gives every related
''' collection an empty set, so callers can add items at once. Control, Alt and Shift are views onto
''' the single integer HotkeyModifiers: each getter tests one bit, and each setter reads the other
''' two flags and rewrites the whole mask through SetModifiers. GetInternalValues picks one private
''' helper for each listed status category. That helper turns an entire enumeration into pairs of an
''' integer code and a German name, and categories without a case yield Nothing.
''' </summary>
Public Class Statuswerte

    #Region "Constructor"
    ''' <summary>
    ''' Each collection starts as its own empty HashSet, so reading or adding to any of them on a
    ''' fresh instance never meets Nothing.
    ''' </summary>
    Public Sub New()
        Me.Ausschreibungen = New HashSet(Of Ausschreibungen)()
        Me.Bewerbungen = New HashSet(Of Bewerbungen)()
        Me.Stellen = New HashSet(Of Stellen)()
        Me.ADR_Familienmitglieder = New HashSet(Of ADR_Familienmitglieder)()
        Me.BesondereTage = New HashSet(Of BesondereTage)()
        Me.EventTeilnehmer = New HashSet(Of EventTeilnehmer)()
        Me.FST_Projekte = New HashSet(Of FST_Projekte)()
        Me.Personenteilnahmen = New HashSet(Of Personenteilnahmen)()
        Me.ProContras = New HashSet(Of ProContras)()
        Me.Ansprechpartner = New HashSet(Of Ansprechpartner)()
        Me.AnsprechpartnerKontakte = New HashSet(Of AnsprechpartnerKontakte)()
        Me.FragenUndAntworten = New HashSet(Of FragenUndAntworten)()
        Me.Kunden = New HashSet(Of Kunden)()
        ' Kunden1 has the same element type as Kunden but gets a separate set, so items added to
        ' one never show up in the other.
        Me.Kunden1 = New HashSet(Of Kunden)()
        Me.Kundenpartner = New HashSet(Of Kundenpartner)()
        Me.Kundenprojekte = New HashSet(Of Kundenprojekte)()
        Me.Lizenzschlüssel = New HashSet(Of Lizenzschlüssel)()
        Me.Protokolle = New HashSet(Of Protokolle)()
        Me.SystemInfos = New HashSet(Of SystemInfo)()
        Me.Termine = New HashSet(Of Termine)()
        Me.Buchungen = New HashSet(Of Buchungen)()
        Me.Vorgänge = New HashSet(Of Vorgänge)()
        Me.ADR_Präsenzen = New HashSet(Of ADR_Präsenzen)()
        Me.Verträge = New HashSet(Of Verträge)()
        Me.SystemProgramme = New HashSet(Of SystemProgramme)()
        Me.Tasks = New HashSet(Of Tasks)()
        Me.Pins = New HashSet(Of Pins)()
        Me.Dienstfahrten = New HashSet(Of Dienstfahrten)()
        Me.Events = New HashSet(Of Events)()
        Me.Raumreservierungen = New HashSet(Of Raumreservierungen)()
        Me.TaskGoals = New HashSet(Of TaskGoals)()
        Me.Aufgabenmappen = New HashSet(Of Aufgabenmappen)()
        Me.Roadmaps = New HashSet(Of Roadmaps)()
        Me.Epics = New HashSet(Of Epics)()
    End Sub
    #End Region

#Region "Properties"
    ''' <summary>
    ''' Reads bit 1 of HotkeyModifiers. Example: with HotkeyModifiers = 5 (binary 101), Control and
    ''' Shift read True and Alt reads False.
    ''' </summary>
    Public Property Control As Boolean
        Get
            Return (Me.HotkeyModifiers And 1) = 1
        End Get
        Set(ByVal value As Boolean)
            ' Passing the current Alt and Shift keeps those flags while only this one changes;
            ' both getters run before SetModifiers overwrites the mask, so they still see the old
            ' value.
            SetModifiers(value, Me.Alt, Me.Shift)
        End Set
    End Property

    Public Property Alt As Boolean
        Get
            ' Reads bit 2 of the mask, so masks of 2, 3, 6 or 7 make it True and 5 does not.
            Return (Me.HotkeyModifiers And 2) = 2
        End Get
        Set(ByVal value As Boolean)
            ' Example: from HotkeyModifiers = 5, setting Alt to True calls SetModifiers(True,
            ' True, True) and stores 7.
            SetModifiers(Me.Control, value, Me.Shift)
        End Set
    End Property

    Public Property Shift As Boolean
        Get
            ' Reads bit 4 of the mask, the highest of the three flags the setters can produce.
            Return (Me.HotkeyModifiers And 4) = 4
        End Get
        Set(ByVal value As Boolean)
            ' Example: from HotkeyModifiers = 7, setting Shift to False stores 1 Or 2 = 3.
            SetModifiers(Me.Control, Me.Alt, value)
        End Set
    End Property

    ''' <summary>
    ''' Rebuilds the mask from scratch as the OR of 1, 2 and 4, so any other bits held in
    ''' HotkeyModifiers are dropped by every setter call. Example: a stored 9 becomes 1 after
    ''' setting Control to True, because only bit 1 is carried over.
    ''' </summary>
    Private Sub SetModifiers(control As Boolean, alt As Boolean, shift As Boolean)
        Me.HotkeyModifiers = If(control, 1, 0) Or If(alt, 2, 0) Or If(shift, 4, 0)
    End Sub

    ''' <summary>
    ''' Dispatches on the status category to one helper per category, and each helper builds a fresh
    ''' list on every call. Category names and enumeration names do not always match; for example,
    ''' TasksStatus reads AufgabenStatusInternals, VertraegeStatus reads VertragStatusInternals and
    ''' FragenUndAntwortenStatus reads FragenStatusInternals.
    ''' </summary>
    Public Function GetInternalValues(type As HumanResourcesEnums.StatuswerteTypen) As IEnumerable(Of KeyValuePair(Of Integer, String))
        Select Case type
            Case HumanResourcesEnums.StatuswerteTypen.AnsprechpartnerStatus
                Return GetAnsprechpartnerStateInternalValues()
            Case HumanResourcesEnums.StatuswerteTypen.AnsprechpartnerKontaktStatus
                Return GetAnsprechpartnerKontaktStateInternalValues()
            Case HumanResourcesEnums.StatuswerteTypen.AusschreibungenStatus
                Return GetAdvertisementStateInternalValues()
            Case HumanResourcesEnums.StatuswerteTypen.BesondereTageStatus
                Return GetSpecialDayStateInternalValues()
            Case HumanResourcesEnums.StatuswerteTypen.BewerbungenStatus
                Return GetApplicationStateInternalValues()
            Case HumanResourcesEnums.StatuswerteTypen.FamilienmitgliedStatus
                Return GetFamilyMemberStateInternalValues()
            Case HumanResourcesEnums.StatuswerteTypen.KundenStatus
                Return GetCustomerStateInternalValues()
            Case HumanResourcesEnums.StatuswerteTypen.KundenpartnerStatus
                Return GetCustomerPartnerStateInternalValues()
            Case HumanResourcesEnums.StatuswerteTypen.ProjektStatus
                Return GetProjectStateInternalValues()
            Case HumanResourcesEnums.StatuswerteTypen.StellenStatus
                Return GetVacanyStateInternalValues()
            Case HumanResourcesEnums.StatuswerteTypen.SysteminfoStatus
                Return GetSystemInfoInternalValues()
            Case HumanResourcesEnums.StatuswerteTypen.TasksStatus
                Return GetTaskStateInternalValues()
            Case HumanResourcesEnums.StatuswerteTypen.TerminStatus
                Return GetMeetingStateInternalValues()
            Case HumanResourcesEnums.StatuswerteTypen.VertraegeStatus
                Return GetContractStateInternalValues()
            Case HumanResourcesEnums.StatuswerteTypen.FragenUndAntwortenStatus
                Return GetQuestionsAnswersStateInternalValues()
            Case HumanResourcesEnums.StatuswerteTypen.KundenprojektStatus
                Return GetCustomerProjectInternalValues()
            Case HumanResourcesEnums.StatuswerteTypen.EventState
                Return GetEventsInternalValues()
            Case HumanResourcesEnums.StatuswerteTypen.PinFeedStatus
                Return GetFeedsInternalValues()
        End Select

        ' Reached for any category without a case above, so callers must check for Nothing rather
        ' than expect an empty sequence.
        Return Nothing
    End Function
    ''' <summary>
    ''' Serves PinFeedStatus. All helpers below share its shape. Each walks every named value of one
    ''' enumeration in the order Enum.GetValues returns them, which is sorted by binary value. It
    ''' keys each value by its Integer cast and asks EnumNames.GetGermanName for the display text.
    ''' </summary>
    Private Function GetFeedsInternalValues() As IEnumerable(Of KeyValuePair(Of Integer, String))
        Dim stati = New List(Of KeyValuePair(Of Integer, String))()

        For Each enumValue As HumanResourcesEnums.FeedStatusInternals In [Enum].GetValues(GetType(HumanResourcesEnums.FeedStatusInternals))
            ' The key is the member's numeric value, not its index in the list, so gaps in the
            ' numbering carry through: members numbered 0, 5 and 10 yield keys 0, 5 and 10 at list
            ' positions 0, 1 and 2.
            stati.Add(New KeyValuePair(Of Integer, String)(CInt(enumValue), HumanResourcesEnums.EnumNames.GetGermanName(enumValue)))
        Next

        ' An enumeration with no members yields an empty list here, not Nothing; only the
        ' dispatcher returns Nothing.
        Return stati
    End Function
    ''' <summary>
    ''' Serves EventState. Its enumeration is named EventStatusInternals, so its name differs from
    ''' the category name.
    ''' </summary>
    Private Function GetEventsInternalValues() As IEnumerable(Of KeyValuePair(Of Integer, String))
        Dim stati = New List(Of KeyValuePair(Of Integer, String))()

        For Each enumValue As HumanResourcesEnums.EventStatusInternals In [Enum].GetValues(GetType(HumanResourcesEnums.EventStatusInternals))
            stati.Add(New KeyValuePair(Of Integer, String)(CInt(enumValue), HumanResourcesEnums.EnumNames.GetGermanName(enumValue)))
        Next

        Return stati
    End Function
    ''' <summary>
    ''' Serves AusschreibungenStatus by listing AusschreibungenStatusInternals.
    ''' </summary>
    Private Function GetAdvertisementStateInternalValues() As IEnumerable(Of KeyValuePair(Of Integer, String))
        Dim stati = New List(Of KeyValuePair(Of Integer, String))()

        For Each enumValue As HumanResourcesEnums.AusschreibungenStatusInternals In [Enum].GetValues(GetType(HumanResourcesEnums.AusschreibungenStatusInternals))
            stati.Add(New KeyValuePair(Of Integer, String)(CInt(enumValue), HumanResourcesEnums.EnumNames.GetGermanName(enumValue)))
        Next

        Return stati
    End Function
    ''' <summary>
    ''' Serves AnsprechpartnerStatus; it is distinct from the contact-status helper that follows,
    ''' which reads a separate enumeration.
    ''' </summary>
    Private Function GetAnsprechpartnerStateInternalValues() As IEnumerable(Of KeyValuePair(Of Integer, String))
        Dim stati = New List(Of KeyValuePair(Of Integer, String))()

        For Each enumValue As HumanResourcesEnums.AnsprechpartnerStatusInternals In [Enum].GetValues(GetType(HumanResourcesEnums.AnsprechpartnerStatusInternals))
            stati.Add(New KeyValuePair(Of Integer, String)(CInt(enumValue), HumanResourcesEnums.EnumNames.GetGermanName(enumValue)))
        Next

        Return stati
    End Function
    ''' <summary>
    ''' Serves AnsprechpartnerKontaktStatus by listing AnsprechpartnerKontaktStatusInternals.
    ''' </summary>
    Private Function GetAnsprechpartnerKontaktStateInternalValues() As IEnumerable(Of KeyValuePair(Of Integer, String))
        Dim stati = New List(Of KeyValuePair(Of Integer, String))()

        For Each enumValue As HumanResourcesEnums.AnsprechpartnerKontaktStatusInternals In [Enum].GetValues(GetType(HumanResourcesEnums.AnsprechpartnerKontaktStatusInternals))
            stati.Add(New KeyValuePair(Of Integer, String)(CInt(enumValue), HumanResourcesEnums.EnumNames.GetGermanName(enumValue)))
        Next

        Return stati
    End Function
    ''' <summary>
    ''' Serves BewerbungenStatus by listing BewerbungenStatusInternals.
    ''' </summary>
    Private Function GetApplicationStateInternalValues() As IEnumerable(Of KeyValuePair(Of Integer, String))
        Dim stati = New List(Of KeyValuePair(Of Integer, String))()

        For Each enumValue As HumanResourcesEnums.BewerbungenStatusInternals In [Enum].GetValues(GetType(HumanResourcesEnums.BewerbungenStatusInternals))
            stati.Add(New KeyValuePair(Of Integer, String)(CInt(enumValue), HumanResourcesEnums.EnumNames.GetGermanName(enumValue)))
        Next

        Return stati
    End Function
    ''' <summary>
    ''' Serves VertraegeStatus, whose enumeration is spelled VertragStatusInternals.
    ''' </summary>
    Private Function GetContractStateInternalValues() As IEnumerable(Of KeyValuePair(Of Integer, String))
        Dim stati = New List(Of KeyValuePair(Of Integer, String))()

        For Each enumValue As HumanResourcesEnums.VertragStatusInternals In [Enum].GetValues(GetType(HumanResourcesEnums.VertragStatusInternals))
            stati.Add(New KeyValuePair(Of Integer, String)(CInt(enumValue), HumanResourcesEnums.EnumNames.GetGermanName(enumValue)))
        Next

        Return stati
    End Function
    ''' <summary>
    ''' Serves FragenUndAntwortenStatus, whose enumeration is FragenStatusInternals.
    ''' </summary>
    Private Function GetQuestionsAnswersStateInternalValues() As IEnumerable(Of KeyValuePair(Of Integer, String))
        Dim stati = New List(Of KeyValuePair(Of Integer, String))()

        For Each enumValue As HumanResourcesEnums.FragenStatusInternals In [Enum].GetValues(GetType(HumanResourcesEnums.FragenStatusInternals))
            stati.Add(New KeyValuePair(Of Integer, String)(CInt(enumValue), HumanResourcesEnums.EnumNames.GetGermanName(enumValue)))
        Next

        Return stati
    End Function
    ''' <summary>
    ''' Serves KundenpartnerStatus by listing KundenpartnerStatusInternals.
    ''' </summary>
    Private Function GetCustomerPartnerStateInternalValues() As IEnumerable(Of KeyValuePair(Of Integer, String))
        Dim stati = New List(Of KeyValuePair(Of Integer, String))()

        For Each enumValue As HumanResourcesEnums.KundenpartnerStatusInternals In [Enum].GetValues(GetType(HumanResourcesEnums.KundenpartnerStatusInternals))
            stati.Add(New KeyValuePair(Of Integer, String)(CInt(enumValue), HumanResourcesEnums.EnumNames.GetGermanName(enumValue)))
        Next

        Return stati
    End Function
    ''' <summary>
    ''' Serves KundenStatus by listing KundenStatusInternals.
    ''' </summary>
    Private Function GetCustomerStateInternalValues() As IEnumerable(Of KeyValuePair(Of Integer, String))
        Dim stati = New List(Of KeyValuePair(Of Integer, String))()

        For Each enumValue As HumanResourcesEnums.KundenStatusInternals In [Enum].GetValues(GetType(HumanResourcesEnums.KundenStatusInternals))
            stati.Add(New KeyValuePair(Of Integer, String)(CInt(enumValue), HumanResourcesEnums.EnumNames.GetGermanName(enumValue)))
        Next

        Return stati
    End Function
    ''' <summary>
    ''' Serves FamilienmitgliedStatus by listing FamilienmitgliedStatusInternals.
    ''' </summary>
    Private Function GetFamilyMemberStateInternalValues() As IEnumerable(Of KeyValuePair(Of Integer, String))
        Dim stati = New List(Of KeyValuePair(Of Integer, String))()

        For Each enumValue As HumanResourcesEnums.FamilienmitgliedStatusInternals In [Enum].GetValues(GetType(HumanResourcesEnums.FamilienmitgliedStatusInternals))
            stati.Add(New KeyValuePair(Of Integer, String)(CInt(enumValue), HumanResourcesEnums.EnumNames.GetGermanName(enumValue)))
        Next

        Return stati
    End Function
    ''' <summary>
    ''' Serves TerminStatus by listing TerminStatusInternals.
    ''' </summary>
    Private Function GetMeetingStateInternalValues() As IEnumerable(Of KeyValuePair(Of Integer, String))
        Dim stati = New List(Of KeyValuePair(Of Integer, String))()

        For Each enumValue As HumanResourcesEnums.TerminStatusInternals In [Enum].GetValues(GetType(HumanResourcesEnums.TerminStatusInternals))
            stati.Add(New KeyValuePair(Of Integer, String)(CInt(enumValue), HumanResourcesEnums.EnumNames.GetGermanName(enumValue)))
        Next

        Return stati
    End Function
    ''' <summary>
    ''' Serves ProjektStatus; it is separate from the customer-project helper at the end, which
    ''' reads KundenprojektStatusInternals.
    ''' </summary>
    Private Function GetProjectStateInternalValues() As IEnumerable(Of KeyValuePair(Of Integer, String))
        Dim stati = New List(Of KeyValuePair(Of Integer, String))()

        For Each enumValue As HumanResourcesEnums.ProjektStatusInternals In [Enum].GetValues(GetType(HumanResourcesEnums.ProjektStatusInternals))
            stati.Add(New KeyValuePair(Of Integer, String)(CInt(enumValue), HumanResourcesEnums.EnumNames.GetGermanName(enumValue)))
        Next

        Return stati
    End Function
    ''' <summary>
    ''' Serves BesondereTageStatus by listing BesondereTageStatusInternals.
    ''' </summary>
    Private Function GetSpecialDayStateInternalValues() As IEnumerable(Of KeyValuePair(Of Integer, String))
        Dim stati = New List(Of KeyValuePair(Of Integer, String))()

        For Each enumValue As HumanResourcesEnums.BesondereTageStatusInternals In [Enum].GetValues(GetType(HumanResourcesEnums.BesondereTageStatusInternals))
            stati.Add(New KeyValuePair(Of Integer, String)(CInt(enumValue), HumanResourcesEnums.EnumNames.GetGermanName(enumValue)))
        Next

        Return stati
    End Function
    ''' <summary>
    ''' Serves SysteminfoStatus by listing SysteminfoStatusInternals.
    ''' </summary>
    Private Function GetSystemInfoInternalValues() As IEnumerable(Of KeyValuePair(Of Integer, String))
        Dim stati = New List(Of KeyValuePair(Of Integer, String))()

        For Each enumValue As HumanResourcesEnums.SysteminfoStatusInternals In [Enum].GetValues(GetType(HumanResourcesEnums.SysteminfoStatusInternals))
            stati.Add(New KeyValuePair(Of Integer, String)(CInt(enumValue), HumanResourcesEnums.EnumNames.GetGermanName(enumValue)))
        Next

        Return stati
    End Function
    ''' <summary>
    ''' Serves TasksStatus, whose enumeration is AufgabenStatusInternals.
    ''' </summary>
    Private Function GetTaskStateInternalValues() As IEnumerable(Of KeyValuePair(Of Integer, String))
        Dim stati = New List(Of KeyValuePair(Of Integer, String))()

        For Each enumValue As HumanResourcesEnums.AufgabenStatusInternals In [Enum].GetValues(GetType(HumanResourcesEnums.AufgabenStatusInternals))
            stati.Add(New KeyValuePair(Of Integer, String)(CInt(enumValue), HumanResourcesEnums.EnumNames.GetGermanName(enumValue)))
        Next

        Return stati
    End Function
    ''' <summary>
    ''' Serves StellenStatus by listing StellenStatusInternals.
    ''' </summary>
    Private Function GetVacanyStateInternalValues() As IEnumerable(Of KeyValuePair(Of Integer, String))
        Dim stati = New List(Of KeyValuePair(Of Integer, String))()

        For Each enumValue As HumanResourcesEnums.StellenStatusInternals In [Enum].GetValues(GetType(HumanResourcesEnums.StellenStatusInternals))
            stati.Add(New KeyValuePair(Of Integer, String)(CInt(enumValue), HumanResourcesEnums.EnumNames.GetGermanName(enumValue)))
        Next

        Return stati
    End Function
    ''' <summary>
    ''' Serves KundenprojektStatus by listing KundenprojektStatusInternals.
    ''' </summary>
    Private Function GetCustomerProjectInternalValues() As IEnumerable(Of KeyValuePair(Of Integer, String))
        Dim stati = New List(Of KeyValuePair(Of Integer, String))()

        For Each enumValue As HumanResourcesEnums.KundenprojektStatusInternals In [Enum].GetValues(GetType(HumanResourcesEnums.KundenprojektStatusInternals))
            stati.Add(New KeyValuePair(Of Integer, String)(CInt(enumValue), HumanResourcesEnums.EnumNames.GetGermanName(enumValue)))
        Next

        Return stati
    End Function

    ''' <summary>
    ''' Scalar values of the status record; among them, only HotkeyModifiers is read or written by
    ''' the logic in this class.
    ''' </summary>
    Public Property StatusUID As Guid
    ''' <summary>
    ''' SymbolUID is nullable, and Symbole below is a separate reference property; nothing in this
    ''' class keeps the two in step.
    ''' </summary>
    Public Property SymbolUID As Guid?
    Public Property Typ As Integer
    Public Property Bezeichnung As String
    Public Property Kürzel As String
    Public Property SortId As Integer
    Public Property Farbe As Integer
    Public Property Hinweis As String
    Public Property InternerWert As Integer
    Public Property Storno As Boolean
    Public Property IstStandard As Boolean
    ''' <summary>
    ''' Bit mask behind Control (1), Alt (2) and Shift (4). Writing it directly sets several flags
    ''' at once, for example 3 for Control plus Alt, and it is the only way to store bits beyond
    ''' these three.
    ''' </summary>
    Public Property HotkeyModifiers As Integer
    ''' <summary>
    ''' Nullable, so a status can carry modifier flags with no key code; no code in this class reads
    ''' or sets it.
    ''' </summary>
    Public Property HotkeyCode As Integer?

    ''' <summary>
    ''' Overridable so a derived type can override these collection properties; the constructor
    ''' fills each one with an empty set.
    ''' </summary>
    Public Overridable Property Ausschreibungen As ICollection(Of Ausschreibungen)
    Public Overridable Property Bewerbungen As ICollection(Of Bewerbungen)
    Public Overridable Property Stellen As ICollection(Of Stellen)
    Public Overridable Property ADR_Familienmitglieder As ICollection(Of ADR_Familienmitglieder)
    Public Overridable Property BesondereTage As ICollection(Of BesondereTage)
    Public Overridable Property EventTeilnehmer As ICollection(Of EventTeilnehmer)
    Public Overridable Property FST_Projekte As ICollection(Of FST_Projekte)
    Public Overridable Property Personenteilnahmen As ICollection(Of Personenteilnahmen)
    Public Overridable Property ProContras As ICollection(Of ProContras)
    Public Overridable Property Ansprechpartner As ICollection(Of Ansprechpartner)
    Public Overridable Property AnsprechpartnerKontakte As ICollection(Of AnsprechpartnerKontakte)
    Public Overridable Property FragenUndAntworten As ICollection(Of FragenUndAntworten)
    Public Overridable Property Kunden As ICollection(Of Kunden)
    Public Overridable Property Kunden1 As ICollection(Of Kunden)
    Public Overridable Property Kundenpartner As ICollection(Of Kundenpartner)
    Public Overridable Property Kundenprojekte As ICollection(Of Kundenprojekte)
    Public Overridable Property Lizenzschlüssel As ICollection(Of Lizenzschlüssel)
    Public Overridable Property Protokolle As ICollection(Of Protokolle)
    ''' <summary>
    ''' Symbole is the one single-valued related property here and is not set by the constructor, so
    ''' it stays Nothing until assigned.
    ''' </summary>
    Public Overridable Property Symbole As Symbole
    Public Overridable Property SystemInfos As ICollection(Of SystemInfo)
    Public Overridable Property Termine As ICollection(Of Termine)
    Public Overridable Property Buchungen As ICollection(Of Buchungen)
    Public Overridable Property Vorgänge As ICollection(Of Vorgänge)
    Public Overridable Property ADR_Präsenzen As ICollection(Of ADR_Präsenzen)
    Public Overridable Property Verträge As ICollection(Of Verträge)
    Public Overridable Property SystemProgramme As ICollection(Of SystemProgramme)
    Public Overridable Property Tasks As ICollection(Of Tasks)
    Public Overridable Property Pins As ICollection(Of Pins)
    Public Overridable Property Dienstfahrten As ICollection(Of Dienstfahrten)
    Public Overridable Property Events As ICollection(Of Events)
    Public Overridable Property Raumreservierungen As ICollection(Of Raumreservierungen)
    Public Overridable Property TaskGoals As ICollection(Of TaskGoals)
    Public Overridable Property Aufgabenmappen As ICollection(Of Aufgabenmappen)
    Public Overridable Property Roadmaps As ICollection(Of Roadmaps)
    ''' <summary>
    ''' Any new collection property added here needs a matching assignment in the constructor, or it
    ''' starts as Nothing, unlike the others.
    ''' </summary>
    Public Overridable Property Epics As ICollection(Of Epics)
#End Region

End Class
