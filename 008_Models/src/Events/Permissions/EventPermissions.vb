Namespace Events.Permissions

    ''' <summary>
    ''' Which event tabs a user may see. Every flag starts False until set.
    ''' </summary>
    Public Class EventPermissions

#Region "properties"
        Public Property Events As Boolean

        ''' <summary>
        ''' Eigenschaften-Tab
        ''' </summary>
        Public Property Eventdata As Boolean

        ''' <summary>
        ''' Notizen-Tab
        ''' </summary>
        Public Property Notes As Boolean

        ''' <summary>
        ''' Gewinn und Aufwand - Tab
        ''' </summary>
        Public Property EarningsAndExpenses As Boolean
        Public Property Functions As Boolean
        Public Property Lists As Boolean

        ''' <summary>
        ''' Leistungsdokumentation
        ''' </summary>
        Public Property Agenda As Boolean

        Public Property Tasks As Boolean

        ''' <summary>
        ''' Privat-Tab
        ''' </summary>
        Public Property Personal As Boolean

        ''' <summary>
        ''' Dokumente Tab
        ''' </summary>
        Public Property Documents As Boolean

        ''' <summary>
        ''' Mitglieder Tab
        ''' </summary>
        Public Property Participants As Boolean
        ''' <summary>
        ''' Created with the instance, so Sidebar is never Nothing unless it is replaced.
        ''' </summary>
        Public Property Sidebar As New SidebarPermissions

#End Region

        ''' <summary>
        ''' Per-section flags for the event sidebar. The Sidebar flag covers the whole sidebar, the
        ''' other flags cover one section each.
        ''' </summary>
        Public Class SidebarPermissions

            ''' <summary>
            ''' Seitenleiste wird vollständig ausgeblendet
            ''' </summary>
            Public Property Sidebar As Boolean

            ''' <summary>
            ''' Zeitraum und Zuordnungen vollständig ausblenden
            ''' </summary>
            Public Property PeriodAndAssignments As Boolean
            Public Property Customer As Boolean

            ''' <summary>
            ''' Private Termine vollständig ausblenden
            ''' </summary>
            Public Property Personalcommitments As Boolean
            Public Property Editors As Boolean
            Public Property Locations As Boolean
            Public Property Summaries As Boolean
            Public Property RoomsAndReservations As Boolean
            Public Property ParticipantInfos As Boolean
            Public Property Wishes As Boolean

        End Class

    End Class


End Namespace
