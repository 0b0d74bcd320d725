Namespace TaskManagement
''' <summary>
''' Flat record of one task activity plus display fields of its employee and type. Every property
''' only reads or writes its backing field, with no validation and no change events.
''' </summary>
Public Class TaskActionData
    Private _TaskActionUID As Guid
    Private _TaskUID As Guid
    ''' <summary>
    ''' Nothing when no date is set. The value is not checked against WorkStart or WorkEnd.
    ''' </summary>
    Private _Day As Date?
    Private _Duration As Double
    Private _EmployeeName As String
    Private _EmployeeShortName As String
    Private _EditorUID As Guid
    Private _ReminderAt As Date?
    Private _ReminderType As HumanResourcesEnums.TaskActionErinnerungstypen
    Private _State As HumanResourcesEnums.TaskActionStatus
    ''' <summary>
    ''' Step is a Visual Basic keyword, hence the brackets in the property declaration; member
    ''' access such as x.Step needs none.
    ''' </summary>
    Private _Step As Integer
    Private _Text As String
    Private _Title As String
    Private _WorkEnd As Date?
    Private _WorkStart As Date?
    Private _TypeName As String
    Private _TypeShortName As String
    Private _TypeColor As Integer
    Private _TypeUID As Guid?
    Private _TypeSymbol As Byte()

    ''' <summary>
    ''' Ruft den ID-Wert einer Arbeitsaktivität ab oder legt ihn fest.
    ''' </summary>
    Public Property TaskActionUID As Guid
        Get
            Return _TaskActionUID
        End Get
        Set(value As Guid)
            _TaskActionUID = value
        End Set
    End Property

    ''' <summary>
    ''' Ruft die TaskUID ab oder legt sie fest.
    ''' </summary>
    ''' <value>Die id.</value>
    Public Property TaskUID As Guid
        Get
            Return _TaskUID
        End Get
        Set(value As Guid)
            _TaskUID = value
        End Set
    End Property

    ''' <summary>
    ''' Ruft das Datum ab, an dem die Aktivität ausgeführt werden soll oder auszuführen ist.
    ''' </summary>
    ''' <value>Das Datum.</value>
    Public Property Day As Date?
        Get
            Return _Day
        End Get
        Set(value As Date?)
            _Day = value
        End Set
    End Property

    ''' <summary>
    ''' Stored on its own: nothing here derives Duration from WorkStart and WorkEnd or checks it
    ''' against them.
    ''' </summary>
    Public Property Duration As Double
        Get
            Return _Duration
        End Get
        Set(value As Double)
            _Duration = value
        End Set
    End Property

    ''' <summary>
    ''' Ruft den Namen der zugewiesenen Mitarbeiters ab.
    ''' </summary>
    ''' <value>Der Name.</value>
    Public Property EmployeeName As String
        Get
            Return _EmployeeName
        End Get
        Set(value As String)
            _EmployeeName = value
        End Set
    End Property

    ''' <summary>
    ''' Ruft ab oder legt fest, welches Kürzel der zugewiesene Mitarbeiter hat.
    ''' </summary>
    ''' <value>Das Kürzel.</value>
    Public Property EmployeeShortName As String
        Get
            Return _EmployeeShortName
        End Get
        Set(value As String)
            _EmployeeShortName = value
        End Set
    End Property

    ''' <summary>
    ''' Ruft ab oder legt fest, welch Mitarbeiter zuletzt die Verantwortung für die Arbeitsaktivität übernommen hat.
    ''' </summary>
    ''' <value>Die ID des Mitarbeiters, der zuletzt die Verantwortung übernommen hat.</value>
    Public Property EditorUID As Guid
        Get
            Return _EditorUID
        End Get
        Set(value As Guid)
            _EditorUID = value
        End Set
    End Property


    ''' <summary>
    ''' Set independently of ReminderType; no rule in this class ties a reminder time to a reminder
    ''' type.
    ''' </summary>
    Public Property ReminderAt As Date?
        Get
            Return _ReminderAt
        End Get
        Set(value As Date?)
            _ReminderAt = value
        End Set
    End Property


    ''' <summary>
    ''' Ruft ab oder legt fest, welche Erinnerung für die Arbeitsaktivität gewünscht ist.
    ''' </summary>
    ''' <value>Art der Erinnerung.</value>
    Public Property ReminderType As HumanResourcesEnums.TaskActionErinnerungstypen
        Get
            Return _ReminderType
        End Get
        Set(value As HumanResourcesEnums.TaskActionErinnerungstypen)
            _ReminderType = value
        End Set
    End Property

    ''' <summary>
    ''' Ruft den Status der Arbeitsaktivität ab (geplant, in Arbeit, abgeschlossen) oder legt ihn fest.
    ''' </summary>
    ''' <value>Der Status.</value>
    Public Property State As HumanResourcesEnums.TaskActionStatus
        Get
            Return _State
        End Get
        Set(value As HumanResourcesEnums.TaskActionStatus)
            _State = value
        End Set
    End Property

    ''' <summary>
    ''' Ruft die Reihenfolge ab, in der die Arbeitsaktivität ausgeführt werden soll oder auszuführen ist, oder legt sie fest.
    ''' </summary>
    ''' <value>Die Reihenfolge in der die Arbeitsaktivität ausgeführt werden soll.</value>
    Public Property [Step] As Integer
        Get
            Return _Step
        End Get
        Set(value As Integer)
            _Step = value
        End Set
    End Property

    ''' <summary>
    ''' Ruft einen detaillierten Beschreibungstext ab oder legt diesen fest.
    ''' </summary>
    ''' <value>Der Beschreibungstext.</value>
    Public Property Text As String
        Get
            Return _Text
        End Get
        Set(value As String)
            _Text = value
        End Set
    End Property

    ''' <summary>
    ''' Ruft einen Betreff der Arbeitsaktivität ab oder legt ihn fest.
    ''' </summary>
    ''' <value>Der Betreff.</value>
    Public Property Title As String
        Get
            Return _Title
        End Get
        Set(value As String)
            _Title = value
        End Set
    End Property

    ''' <summary>
    ''' Ruft das Ende des (geplanten) Arbeitszeitbereiches der Arbeitsaktivität ab oder legt ihn fest.
    ''' </summary>
    ''' <value>Das Ende.</value>
    Public Property WorkEnd As Date?
        Get
            Return _WorkEnd
        End Get
        Set(value As Date?)
            _WorkEnd = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing means no start is set. Neither setter enforces any order between WorkStart and
    ''' WorkEnd.
    ''' </summary>
    Public Property WorkStart As Date?
        Get
            Return _WorkStart
        End Get
        Set(value As Date?)
            _WorkStart = value
        End Set
    End Property

    Public Property TypeName As String
        Get
            Return _TypeName
        End Get
        Set(value As String)
            _TypeName = value
        End Set
    End Property

    Public Property TypeShortName As String
        Get
            Return _TypeShortName
        End Get
        Set(value As String)
            _TypeShortName = value
        End Set
    End Property

    Public Property TypeColor As Integer
        Get
            Return _TypeColor
        End Get
        Set(value As Integer)
            _TypeColor = value
        End Set
    End Property

    ''' <summary>
    ''' Nullable, unlike TypeColor, TypeName and TypeShortName; with no type, those keep whatever
    ''' was assigned, TypeColor being 0 by default.
    ''' </summary>
    Public Property TypeUID As Guid?
        Get
            Return _TypeUID
        End Get
        Set(value As Guid?)
            _TypeUID = value
        End Set
    End Property

    ''' <summary>
    ''' Arrays are held by reference, so later changes to the assigned array show through this
    ''' property.
    ''' </summary>
    Public Property TypeSymbol As Byte()
        Get
            Return _TypeSymbol
        End Get
        Set(value As Byte())
            _TypeSymbol = value
        End Set
    End Property

End Class
End Namespace
