Imports HumanResourcesEnums

Namespace Cashbook

    ''' <summary>
    ''' Plain data for a named set of booking templates belonging to one money account. Templates
    ''' point to it through their SetUID, and this class holds no list of them. Unlike
    ''' BookingTemplate it raises no change notification. IsDeleted only carries the flag; nothing
    ''' here filters on it.
    ''' </summary>
    Public Class BookingTemplateSet

#Region "Properties"

        ''' <summary>
        ''' Primary key
        ''' </summary>
        ''' <value> Zu verwendender Set  </value>
        Public Property SetUID As Guid

        ''' <summary>
        ''' FK zur Kasse 
        ''' </summary>
        ''' <value>
        ''' The money account uid.
        ''' </value>
        Public Property MoneyAccountUID As Guid

        ''' <summary>
        ''' Gets or sets the color.
        ''' </summary>
        ''' <value> Hintergrundfarbe </value>
        Public Property Color As Integer

        ''' <summary>
        ''' To hide attribute (was once deleted to move)
        ''' </summary>
        ''' <value>
        ''' The is deleted.
        ''' </value>
        Public Property IsDeleted As Boolean

        ''' <summary>
        ''' Gets or sets name of the BuchungsSatz.
        ''' </summary>
        ''' <value> 
        ''' name of the Buchungssatz 
        ''' </value>
        Public Property Name As String

        ''' <summary>
        ''' Gets or sets the note.
        ''' </summary>
        ''' <value> Beschreibung zur Verwendung des Satzes </value>
        Public Property Note As String

        ''' <summary>
        ''' Kurzname zum SatzPresets
        ''' </summary>
        ''' <value> Kurzname </value>
        Public Property Shortname As String

        ''' <summary>
        ''' Gets or sets the sort identifier.
        ''' </summary>
        ''' <value> Sortierfeld für Einträge einer Kasse </value>
        Public Property SortId As Integer

        ''' <summary>
        ''' Gets or sets the visibility.
        ''' </summary>
        ''' <value> Sichtbarkeitkeitslevel Abhängig des FremdApps </value>
        Public Property Visibility As Sichtbarkeitslevel


#End Region

    End Class
End Namespace
