' Backs a splash screen with bindable properties for colors, images, label texts and layouts, and
' shows a license activation status in its footer strip. Initialize must run first: it opens
' Splash.ini in a per-product folder under the common application data path and lets its entries
' override the caller's defaults through the shared Read helpers. It then copies the label
' settings into flat properties and records the two day thresholds. GetLizenzStatus classifies the
' activation expiry against those thresholds, and ShowLizenzStatus maps the result to an icon,
' German status text and footer color. Setters notify only on real changes, and some cascade:
' Footer sets StatusBackColor, which sets StatusForeColor.
Imports Lorvator.IO
Imports Fenmerel.Tools

''' <summary>
''' Implements IDisposable because it holds the image and icon bitmaps, whether they were loaded
''' from files named in the ini or passed in by the caller.
''' </summary>
Public Class SplashViewModel : Inherits ViewModelBase : Implements IDisposable

    ''' <summary>
    ''' Ini section for every per-part setting except the border color, which Initialize reads from
    ''' section Common instead.
    ''' </summary>
    Private Const STR_SectionApplication = "Application"

    ''' <summary>
    ''' ReadLabelProperties appends X, Y, Width, Height and TextAlign to a label key to form its
    ''' layout keys, for example TitleX or TitleTextAlign. Header, Body, Footer and Status are also
    ''' passed to OnPropertyChanged as property names, so their values must stay equal to those
    ''' property names.
    ''' </summary>
    Private Const STR_KeyNameHeader = "Header"
    Private Const STR_KeyNameBody = "Body"
    Private Const STR_KeyNameFooter = "Footer"
    ''' <summary>
    ''' Image and Icon hold file paths, not colors or label settings.
    ''' </summary>
    Private Const STR_KeyNameImage = "Image"
    Private Const STR_KeyNameTitle = "Title"
    Private Const STR_KeyNameSlogan = "Slogan"
    Private Const STR_KeyNameIcon = "Icon"
    Private Const STR_KeyNameVersion = "Version"
    Private Const STR_KeyNameRevision = "Revision"
    Private Const STR_KeyNameCopyright = "Copyright"
    Private Const STR_KeyNameStatus = "Status"

    ''' <summary>
    ''' Opened by Initialize and used by the instance overloads of the Read helpers; it is Nothing
    ''' until Initialize runs.
    ''' </summary>
    Private _IniFile As IniFile
    ''' <summary>
    ''' Day thresholds for GetLizenzStatus: more than _DaysUntilInfo days left is Ok, more than
    ''' _DaysUntilWarning is Info, and more than zero is Attention. Both stay zero until Initialize
    ''' sets them.
    ''' </summary>
    Private _DaysUntilInfo As Integer
    Private _DaysUntilWarning As Integer

    ''' <summary>
    ''' Must run before the view is shown. Each argument is a default that the ini may override; the
    ''' background and label objects passed in are changed in place and kept, not copied. Errors
    ''' while reading the ini are reported through OnReportError and do not escape. Each label
    ''' argument must not be Nothing, because the With blocks after the Try read its members.
    ''' </summary>
    Public Sub Initialize(BorderColor As Color, Header As BackgroundProperties, Body As BackgroundProperties,
                          Footer As BackgroundProperties, ApplicationImage As Bitmap, LabelTitle As LabelProperties,
                          LabelSlogan As LabelProperties, ApplicationIcon As Bitmap, LabelVersion As LabelProperties,
                          LabelRevision As LabelProperties, Version As Version, LabelCopyright As LabelProperties,
                          LabelStatus As LabelProperties, DaysUntilInfo As Integer, DaysUntilWarning As Integer)

        Try
            ' Builds the path from the common application data folder and the product name, so all
            ' users of one product share a single Splash.ini.
            Dim sInifileName As String = My.Computer.FileSystem.CombinePath(Lorvator.IO.SpecialFolders.CommonFolders.CommonAppDataPath(), $"Lorvator\{My.Application.Info.ProductName}\Splash.ini")
            _IniFile = New IniFile(sInifileName)

            ' BorderColor is the one value read from section Common rather than Application.
            Me.BorderColor = ReadBorderColor(BorderColor, "Common", "BorderColor")
            Me.Header = ReadBackgroundProperties(Header, STR_SectionApplication, STR_KeyNameHeader)
            Me.Body = ReadBackgroundProperties(Body, STR_SectionApplication, STR_KeyNameBody)
            Me.Footer = ReadBackgroundProperties(Footer, STR_SectionApplication, STR_KeyNameFooter)
            ' ReadLabelProperties returns the instance it was given, so each parameter still
            ' refers to the caller's object, now updated from the ini.
            LabelTitle = ReadLabelProperties(LabelTitle, STR_SectionApplication, STR_KeyNameTitle)
            LabelSlogan = ReadLabelProperties(LabelSlogan, STR_SectionApplication, STR_KeyNameSlogan)
            LabelVersion = ReadLabelProperties(LabelVersion, STR_SectionApplication, STR_KeyNameVersion)
            LabelRevision = ReadLabelProperties(LabelRevision, STR_SectionApplication, STR_KeyNameRevision)
            LabelStatus = ReadLabelProperties(LabelStatus, STR_SectionApplication, STR_KeyNameStatus)

            ' An empty or missing entry, or a path that does not exist, keeps the caller's bitmap.
            Dim sImageFileName As String = _IniFile.GetValue(STR_SectionApplication, STR_KeyNameImage, True, String.Empty)
            If My.Computer.FileSystem.FileExists(sImageFileName) Then
                ' A bitmap created from a file keeps that file open until the bitmap is disposed,
                ' which happens in Dispose.
                Me.ApplicationImage = New Bitmap(sImageFileName)
            Else
                Me.ApplicationImage = ApplicationImage
            End If

            ' Same rule as the image: the ini path is used only if that file exists.
            Dim sIconFileName As String = _IniFile.GetValue(STR_SectionApplication, STR_KeyNameIcon, True, String.Empty)
            If My.Computer.FileSystem.FileExists(sIconFileName) Then
                Me.ApplicationIcon = New Bitmap(sIconFileName)
            Else
                Me.ApplicationIcon = ApplicationIcon
            End If

            ' SaveFile is called only when both conditions hold; an elevated process with the same
            ' status does not write the file here.
            If _IniFile.Status = UAC.EFileStatus.GeneralError AndAlso Not UAC.IsRunningAsAdmin() Then
                ' Die Datei ist nicht vorhanden und wir haben keine Admin-Rechte. 
                _IniFile.SaveFile()
            End If

        Catch ex As UnauthorizedAccessException
            ' Access denied gets a fixed message asking for read and write access to the file.
            OnReportError("Der Zugriff auf die Splash-Konfigurationsdatei ist aufgrund nicht zugewiesener Rechte nicht möglich.Bitte stellen Sie sicher, dass Sie lesenden und schreibenden Zugriff auf diese Datei besitzen.")
        Catch ex As Exception
            ' Any other failure reports its own message, including an OverflowException from CInt
            ' when a numeric ini value lies beyond the Integer range.
            OnReportError($"Beim Zugriff auf die Splash-Konfigurationsdatei ist der folgende Fehler aufgetreten: {ex.Message}")
        Finally
            ' Restores any part whose read did not finish because an exception jumped past its
            ' assignment, so the view still gets the caller's defaults.
            If Me.Header Is Nothing Then Me.Header = Header
            If Me.Body Is Nothing Then Me.Body = Body
            If Me.Footer Is Nothing Then Me.Footer = Footer
            ' Tests the backing fields, not the properties, because the ApplicationImage and
            ' ApplicationIcon getters never return Nothing.
            If _ApplicationImage Is Nothing Then Me.ApplicationImage = ApplicationImage
            If _ApplicationIcon Is Nothing Then Me.ApplicationIcon = ApplicationIcon
        End Try

        ' Set outside the Try so the thresholds apply even after an ini error.
        _DaysUntilInfo = DaysUntilInfo
        _DaysUntilWarning = DaysUntilWarning

        ' If the ini read failed partway, a label holds whatever values were applied before the
        ' failure, and those are copied as they are.
        With LabelTitle
            ApplicationTitle = .Text
            ApplicationTitleLocation = .Location
            ApplicationTitleSize = .Size
            ApplicationTitleTextAlign = .TextAlign
        End With

        With LabelSlogan
            ApplicationSlogan = .Text
            ApplicationSloganLocation = .Location
            ApplicationSloganSize = .Size
            ApplicationSloganTextAlign = .TextAlign
        End With

        ' Only the layout of LabelVersion is used; the displayed text comes from the Version
        ' argument through ApplicationVersionAsString.
        With LabelVersion
            ' ReSharper disable UseNameofExpression
            ApplicationVersion = Version
            ' ReSharper restore UseNameofExpression
            ApplicationVersionLocation = .Location
            ApplicationVersionSize = .Size
            ApplicationVersionTextAlign = .TextAlign
        End With

        ' The revision text also comes from Version, via ApplicationRevisionAsString, so
        ' LabelRevision supplies layout only.
        With LabelRevision
            ApplicationRevisionLocation = .Location
            ApplicationRevisionSize = .Size
            ApplicationRevisionTextAlign = .TextAlign
        End With

        ' LabelCopyright is used exactly as passed; Initialize does not read it from the ini.
        With LabelCopyright
            ApplicationCopyright = .Text
            ApplicationCopyrightLocation = .Location
            ApplicationCopyrightSize = .Size
            ApplicationCopyrightTextAlign = .TextAlign
        End With

        With LabelStatus
            Status = .Text
            StatusLocation = .Location
            StatusSize = .Size
            StatusTextAlign = .TextAlign
        End With

        ' Clears the wait flag and sets the unknown icon, kept hidden until ShowLizenzStatus picks
        ' the icon for the real state.
        UserContinue = False
        StatusIcon = My.Resources.Lizenz_Unknown
        StatusIconVisible = False
    End Sub

    ''' <summary>
    ''' Instance overload bound to _IniFile, so Initialize must have opened the file first.
    ''' </summary>
    Private Function ReadBorderColor([Default] As Color, Section As String, BorderColor As String) As Color
        Return ReadBorderColor(_IniFile, [Default], Section, BorderColor)
    End Function

    ''' <summary>
    ''' The default goes in as its ToArgb integer text, so a missing key yields it back unchanged. A
    ''' numeric value such as -1 becomes Color.FromArgb(-1), opaque white, while text such as Red
    ''' fails IsNumeric and gives the default. A decimal such as 1.6 passes IsNumeric and CInt
    ''' rounds it to 2; a value beyond the Integer range makes CInt throw.
    ''' </summary>
    Public Shared Function ReadBorderColor(IniFile As IniFile, [Default] As Color, Section As String, BorderColor As String) As Color
        Dim result As Color
        Dim sValue As String = IniFile.GetValue(Section, BorderColor, False, [Default].ToArgb().ToString())
        If IsNumeric(sValue) Then
            result = Color.FromArgb(CInt(sValue))
        Else
            result = [Default]
        End If

        Return result
    End Function

    Private Function ReadBackgroundProperties([Default] As BackgroundProperties, Section As String, Background As String) As BackgroundProperties
        Return ReadBackgroundProperties(_IniFile, [Default], Section, Background)
    End Function

    ''' <summary>
    ''' Changes BackColor on the passed object itself and returns that same object, so the caller's
    ''' instance is modified. A missing or non-numeric entry leaves BackColor as it was.
    ''' </summary>
    Public Shared Function ReadBackgroundProperties(IniFile As IniFile, [Default] As BackgroundProperties, Section As String, Background As String) As BackgroundProperties
        With [Default]
            Dim sValue As String = IniFile.GetValue(Section, Background, False, .BackColor.ToArgb().ToString())
            If IsNumeric(sValue) Then .BackColor = Color.FromArgb(CInt(sValue))
        End With

        Return [Default]
    End Function

    Private Function ReadLabelProperties([Default] As LabelProperties, Section As String, Label As String) As LabelProperties
        Return ReadLabelProperties(_IniFile, [Default], Section, Label)
    End Function

    ''' <summary>
    ''' Updates the passed object in place from up to six keys and returns it. Each numeric key
    ''' falls back to the current value when it is missing or not numeric.
    ''' </summary>
    Public Shared Function ReadLabelProperties(Inifile As IniFile, [Default] As LabelProperties, Section As String, Label As String) As LabelProperties
        With [Default]
            Dim sValue As String

            .Text = Inifile.GetValue(Section, Label, True, .Text)

            Dim x As Integer = .Location.X
            sValue = Inifile.GetValue(Section, $"{Label}X", True, x.ToString())
            If IsNumeric(sValue) Then x = CInt(sValue)

            Dim y As Integer = .Location.Y
            sValue = Inifile.GetValue(Section, $"{Label}Y", True, y.ToString())
            If IsNumeric(sValue) Then y = CInt(sValue)

            ' Location changes only when both coordinates are zero or more; for example TitleX=-5
            ' with TitleY=20 keeps the whole old location, not just the old X.
            If x >= 0 And y >= 0 Then .Location = New Point(x, y)

            Dim width As Integer = .Size.Width
            sValue = Inifile.GetValue(Section, $"{Label}Width", True, width.ToString())
            If IsNumeric(sValue) Then width = CInt(sValue)

            Dim height As Integer = .Size.Height
            sValue = Inifile.GetValue(Section, $"{Label}Height", True, height.ToString())
            If IsNumeric(sValue) Then height = CInt(sValue)

            ' Size needs both sides positive, so Width=200 with Height=0 keeps the old size. A
            ' LabelProperties built with the parameterless constructor starts at 0 by 0 and stays
            ' so unless the ini gives both sides.
            If width > 0 And height > 0 Then .Size = New Size(width, height)

            Dim previousAlign As ContentAlignment = .TextAlign
            ' The alignment is stored as its integer value, so the default text handed to GetValue
            ' is CInt of the current alignment.
            sValue = Inifile.GetValue(Section, $"{Label}TextAlign", True, CInt(previousAlign).ToString())

            ' CInt throws on non-numeric text, and the catch keeps the previous alignment. Any
            ' integer that does convert is cast without checking that it names a defined
            ' ContentAlignment member.
            Try
                .TextAlign = CType(CInt(sValue), ContentAlignment)
            Catch
                .TextAlign = previousAlign
            End Try
        End With

        Return [Default]
    End Function

    ''' <summary>
    ''' Holder for one label's text and layout, filled by ReadLabelProperties and copied into the
    ''' view model's properties by Initialize.
    ''' </summary>
    Public Class LabelProperties
        Public Text As String
        Public Location As Point
        Public Size As Size
        Public TextAlign As ContentAlignment

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Captures the current values of an existing Label, so its designer layout becomes the
        ''' default that the ini can override.
        ''' </summary>
        Public Sub New(Label As Label)
            With Label
                Text = .Text
                Location = .Location
                Size = .Size
                TextAlign = .TextAlign
            End With
        End Sub

    End Class

    ''' <summary>
    ''' Result of GetLizenzStatus: the state, the remaining days as a fraction, and the expiry date.
    ''' _State starts as Lizenz_NoActivation, but the only constructor overwrites all three values.
    ''' </summary>
    Public Class LizenzState
        Private _State As FLizenzsierung.ELizenzstatus = FLizenzsierung.ELizenzstatus.Lizenz_NoActivation
        Public Property State As FLizenzsierung.ELizenzstatus
            Get
                Return _State
            End Get
            Set
                _State = Value
            End Set
        End Property

        ''' <summary>
        ''' Fractional days left, negative once the expiry has passed; the Unknown and
        ''' KeineSeriennummer results carry zero.
        ''' </summary>
        Private _DaysUntilExpired As Double
        Public Property DaysUntilExpired As Double
            Get
                Return _DaysUntilExpired
            End Get
            Set
                _DaysUntilExpired = Value
            End Set
        End Property

        Private _ExpireDate As Date
        Public Property ExpireDate As Date
            Get
                Return _ExpireDate
            End Get
            Set
                _ExpireDate = Value
            End Set
        End Property

        Public Sub New(pState As FLizenzsierung.ELizenzstatus, pDaysUntilExpired As Double, pExpireDate As Date)
            State = pState
            DaysUntilExpired = pDaysUntilExpired
            ExpireDate = pExpireDate
        End Sub
    End Class

    ''' <summary>
    ''' A reference type, so ReadBackgroundProperties changes the caller's instance rather than a
    ''' copy.
    ''' </summary>
    Public Class BackgroundProperties
        Public BackColor As Color
    End Class

    ''' <summary>
    ''' Disposes whatever image and icon are current, including bitmaps the caller passed to
    ''' Initialize. The caller must not use those bitmaps afterwards.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Fields are cleared after disposal, so a second Dispose does nothing and later reads of
        ' the properties get a fresh 1 by 1 bitmap instead of a disposed one.
        If _ApplicationImage IsNot Nothing Then
            _ApplicationImage.Dispose()
            _ApplicationImage = Nothing
        End If
        If _ApplicationIcon IsNot Nothing Then
            _ApplicationIcon.Dispose()
            _ApplicationIcon = Nothing
        End If
    End Sub

    Private _borderColor As Color
    Public Property BorderColor As Color
        Get
            Return _borderColor
        End Get
        Set
            ' Object.Equals compares Color values including their name state, so Color.Red and a
            ' color built from the same ARGB value count as different and still raise a
            ' notification.
            If Not Object.Equals(_borderColor, Value) Then
                _borderColor = Value
                OnPropertyChanged("BorderColor")
            End If
        End Set
    End Property

    Private _Header As BackgroundProperties
    Public Property Header As BackgroundProperties
        Get
            Return _Header
        End Get
        Set
            ' BackgroundProperties does not override Equals, so this compares references; changing
            ' BackColor on the instance already stored raises nothing.
            If Not Object.Equals(Value, _Header) Then
                _Header = Value
                OnPropertyChanged(STR_KeyNameHeader)
                OnPropertyChanged("HeaderBackColor")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Derived from Header, so it throws if read before Header is set; the Header setter raises its
    ''' notification.
    ''' </summary>
    Public ReadOnly Property HeaderBackColor As Color
        Get
            Return Header.BackColor
        End Get
    End Property

    Private _ApplicationCopyright As String
    Public Property ApplicationCopyright As String
        Get
            Return _ApplicationCopyright
        End Get
        Set
            If Not Object.Equals(Value, _ApplicationCopyright) Then
                _ApplicationCopyright = Value
                OnPropertyChanged("ApplicationCopyright")
            End If
        End Set
    End Property

    Private _ApplicationCopyrightLocation As Point
    Public Property ApplicationCopyrightLocation As Point
        Get
            Return _ApplicationCopyrightLocation
        End Get
        Set
            If Not Object.Equals(Value, _ApplicationCopyrightLocation) Then
                _ApplicationCopyrightLocation = Value
                OnPropertyChanged("ApplicationCopyrightLocation")
            End If
        End Set
    End Property

    Private _ApplicationCopyrightSize As Size
    Public Property ApplicationCopyrightSize As Size
        Get
            Return _ApplicationCopyrightSize
        End Get
        Set
            If Not Object.Equals(Value, _ApplicationCopyrightSize) Then
                _ApplicationCopyrightSize = Value
                OnPropertyChanged("ApplicationCopyrightSize")
            End If
        End Set
    End Property

    Private _ApplicationCopyrightTextAlign As ContentAlignment
    Public Property ApplicationCopyrightTextAlign As ContentAlignment
        Get
            Return _ApplicationCopyrightTextAlign
        End Get
        Set
            If Not Object.Equals(Value, _ApplicationCopyrightTextAlign) Then
                _ApplicationCopyrightTextAlign = Value
                OnPropertyChanged("ApplicationCopyrightTextAlign")
            End If
        End Set
    End Property

    Private _Body As BackgroundProperties
    Public Property Body As BackgroundProperties
        Get
            Return _Body
        End Get
        Set
            If Not Object.Equals(Value, _Body) Then
                _Body = Value
                OnPropertyChanged(STR_KeyNameBody)
                OnPropertyChanged("BodyBackColor")
            End If
        End Set
    End Property

    Public ReadOnly Property BodyBackColor As Color
        Get
            ' Like HeaderBackColor, this needs Body to be set and is announced by the Body setter.
            Return Body.BackColor
        End Get
    End Property

    Private _Footer As BackgroundProperties
    Public Property Footer As BackgroundProperties
        Get
            Return _Footer
        End Get
        Set
            If Not Object.Equals(Value, _Footer) Then
                _Footer = Value
                ' Footer drives the status strip: its color becomes StatusBackColor, which in turn
                ' recomputes StatusForeColor. Value must not be Nothing here, or reading BackColor
                ' throws.
                StatusBackColor = Value.BackColor
                OnPropertyChanged(STR_KeyNameFooter)
                OnPropertyChanged("FooterBackColor")
            End If
        End Set
    End Property

    Public ReadOnly Property FooterBackColor As Color
        Get
            Return Footer.BackColor
        End Get
    End Property

    Private _ApplicationImage As Bitmap
    Public Property ApplicationImage As Bitmap
        Get
            ' Never returns Nothing: while no image is set, each read creates a new 1 by 1 bitmap
            ' that this class neither keeps nor disposes.
            Return If(_ApplicationImage, New Bitmap(1, 1))
        End Get
        Set
            If Not Object.Equals(Value, _ApplicationImage) Then
                _ApplicationImage = Value
                OnPropertyChanged("ApplicationImage")
            End If
        End Set
    End Property

    Private _ApplicationTitle As String
    Public Property ApplicationTitle As String
        Get
            Return _ApplicationTitle
        End Get
        Set
            If Not Object.Equals(Value, _ApplicationTitle) Then
                _ApplicationTitle = Value
                OnPropertyChanged("ApplicationTitle")
            End If
        End Set
    End Property

    Private _ApplicationTitleLocation As Point
    Public Property ApplicationTitleLocation As Point
        Get
            Return _ApplicationTitleLocation
        End Get
        Set
            If Not Object.Equals(Value, _ApplicationTitleLocation) Then
                _ApplicationTitleLocation = Value
                OnPropertyChanged("ApplicationTitleLocation")
            End If
        End Set
    End Property

    Private _ApplicationTitleSize As Size
    Public Property ApplicationTitleSize As Size
        Get
            Return _ApplicationTitleSize
        End Get
        Set
            If Not Object.Equals(Value, _ApplicationTitleSize) Then
                _ApplicationTitleSize = Value
                OnPropertyChanged("ApplicationTitleSize")
            End If
        End Set
    End Property

    Private _ApplicationTitleTextAlign As ContentAlignment
    Public Property ApplicationTitleTextAlign As ContentAlignment
        Get
            Return _ApplicationTitleTextAlign
        End Get
        Set
            If Not Object.Equals(Value, _ApplicationTitleTextAlign) Then
                _ApplicationTitleTextAlign = Value
                OnPropertyChanged("ApplicationTitleTextAlign")
            End If
        End Set
    End Property

    Private _ApplicationSlogan As String
    Public Property ApplicationSlogan As String
        Get
            Return _ApplicationSlogan
        End Get
        Set
            If Not Object.Equals(Value, _ApplicationSlogan) Then
                _ApplicationSlogan = Value
                OnPropertyChanged("ApplicationSlogan")
            End If
        End Set
    End Property

    Private _ApplicationSloganLocation As Point
    Public Property ApplicationSloganLocation As Point
        Get
            Return _ApplicationSloganLocation
        End Get
        Set
            If Not Object.Equals(Value, _ApplicationSloganLocation) Then
                _ApplicationSloganLocation = Value
                OnPropertyChanged("ApplicationSloganLocation")
            End If
        End Set
    End Property

    Private _ApplicationSloganSize As Size
    Public Property ApplicationSloganSize As Size
        Get
            Return _ApplicationSloganSize
        End Get
        Set
            If Not Object.Equals(Value, _ApplicationSloganSize) Then
                _ApplicationSloganSize = Value
                OnPropertyChanged("ApplicationSloganSize")
            End If
        End Set
    End Property

    Private _ApplicationSloganTextAlign As ContentAlignment
    Public Property ApplicationSloganTextAlign As ContentAlignment
        Get
            Return _ApplicationSloganTextAlign
        End Get
        Set
            If Not Object.Equals(Value, _ApplicationSloganTextAlign) Then
                _ApplicationSloganTextAlign = Value
                OnPropertyChanged("ApplicationSloganTextAlign")
            End If
        End Set
    End Property

    Private _ApplicationIcon As Bitmap
    Public Property ApplicationIcon As Bitmap
        Get
            ' Same fallback as ApplicationImage: a new 1 by 1 bitmap on each read while the field
            ' is Nothing.
            Return If(_ApplicationIcon, New Bitmap(1, 1))
        End Get
        Set
            If Not Object.Equals(Value, _ApplicationIcon) Then
                _ApplicationIcon = Value
                OnPropertyChanged("ApplicationIcon")
            End If
        End Set
    End Property

    Private _ApplicationVersion As Version
    Public Property ApplicationVersion As Version
        Get
            Return _ApplicationVersion
        End Get
        Set
            ' Also announces both text properties derived from the version, because they have no
            ' setters of their own to raise notifications.
            If Not Object.Equals(Value, _ApplicationVersion) Then
                _ApplicationVersion = Value
                OnPropertyChanged("ApplicationVersion")
                ' ReSharper disable ExplicitCallerInfoArgument
                OnPropertyChanged("ApplicationVersionAsString")
                OnPropertyChanged("ApplicationRevisionAsString")
                ' ReSharper restore ExplicitCallerInfoArgument
            End If
        End Set
    End Property

    Public ReadOnly Property ApplicationVersionAsString As String
        Get
            Return $"Version {ApplicationVersion.Major}.{ApplicationVersion.Minor}.{ApplicationVersion.Build}"
        End Get
    End Property

    Public ReadOnly Property ApplicationRevisionAsString As String
        Get
            Return ApplicationVersion.Revision.ToString()
        End Get
    End Property

    Private _ApplicationVersionLocation As Point
    Public Property ApplicationVersionLocation As Point
        Get
            Return _ApplicationVersionLocation
        End Get
        Set
            If Not Object.Equals(Value, _ApplicationVersionLocation) Then
                _ApplicationVersionLocation = Value
                OnPropertyChanged("ApplicationVersionLocation")
            End If
        End Set
    End Property

    Private _ApplicationVersionSize As Size
    Public Property ApplicationVersionSize As Size
        Get
            Return _ApplicationVersionSize
        End Get
        Set
            If Not Object.Equals(Value, _ApplicationVersionSize) Then
                _ApplicationVersionSize = Value
                OnPropertyChanged("ApplicationVersionSize")
            End If
        End Set
    End Property

    Private _ApplicationVersionTextAlign As ContentAlignment
    Public Property ApplicationVersionTextAlign As ContentAlignment
        Get
            Return _ApplicationVersionTextAlign
        End Get
        Set
            If Not Object.Equals(Value, _ApplicationVersionTextAlign) Then
                _ApplicationVersionTextAlign = Value
                OnPropertyChanged("ApplicationVersionTextAlign")
            End If
        End Set
    End Property

    Private _ApplicationRevisionLocation As Point
    Public Property ApplicationRevisionLocation As Point
        Get
            Return _ApplicationRevisionLocation
        End Get
        Set
            If Not Object.Equals(Value, _ApplicationRevisionLocation) Then
                _ApplicationRevisionLocation = Value
                OnPropertyChanged("ApplicationRevisionLocation")
            End If
        End Set
    End Property

    Private _ApplicationRevisionSize As Size
    Public Property ApplicationRevisionSize As Size
        Get
            Return _ApplicationRevisionSize
        End Get
        Set
            If Not Object.Equals(Value, _ApplicationRevisionSize) Then
                _ApplicationRevisionSize = Value
                OnPropertyChanged("ApplicationRevisionSize")
            End If
        End Set
    End Property

    Private _ApplicationRevisionTextAlign As ContentAlignment
    Public Property ApplicationRevisionTextAlign As ContentAlignment
        Get
            Return _ApplicationRevisionTextAlign
        End Get
        Set
            If Not Object.Equals(Value, _ApplicationRevisionTextAlign) Then
                _ApplicationRevisionTextAlign = Value
                OnPropertyChanged("ApplicationRevisionTextAlign")
            End If
        End Set
    End Property

    Private _Status As String
    Public Property Status As String
        Get
            Return _Status
        End Get
        Set
            If Not Object.Equals(Value, _Status) Then
                _Status = Value
                ' The constant's value equals the property name, so bindings to Status are
                ' notified.
                OnPropertyChanged(STR_KeyNameStatus)
            End If
        End Set
    End Property

    Private _StatusLocation As Point
    Public Property StatusLocation As Point
        Get
            Return _StatusLocation
        End Get
        Set
            If Not Object.Equals(Value, _StatusLocation) Then
                _StatusLocation = Value
                OnPropertyChanged("StatusLocation")
            End If
        End Set
    End Property

    Private _StatusSize As Size
    Public Property StatusSize As Size
        Get
            Return _StatusSize
        End Get
        Set
            If Not Object.Equals(Value, _StatusSize) Then
                _StatusSize = Value
                OnPropertyChanged("StatusSize")
            End If
        End Set
    End Property

    Private _StatusTextAlign As ContentAlignment
    Public Property StatusTextAlign As ContentAlignment
        Get
            Return _StatusTextAlign
        End Get
        Set
            If Not Object.Equals(Value, _StatusTextAlign) Then
                _StatusTextAlign = Value
                OnPropertyChanged("StatusTextAlign")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Raised at the start of every ShowLicenses call, with Nothing as the event arguments.
    ''' </summary>
    Public Event ProtectionChanged(sender As Object, e As EventArgs)
    Private _userContinue As Boolean
    ''' <summary>
    ''' With Wait False this only raises ProtectionChanged. With Wait True it refreshes the status
    ''' strip; if the state is not Lizenz_Ok, it sets UserContinue and keeps pumping window messages
    ''' until other code sets UserContinue back to False. If the state is Ok, it blocks the calling
    ''' thread for five seconds. Initialize must have run so the thresholds are set.
    ''' </summary>
    Public Sub ShowLicenses(Wait As Boolean)
        RaiseEvent ProtectionChanged(Me, Nothing)
        If Wait Then
            Dim lizenzStatus As LizenzState = ShowLizenzStatus()
            If lizenzStatus.State <> FLizenzsierung.ELizenzstatus.Lizenz_Ok Then
                UserContinue = True
                ' Application.DoEvents lets queued window messages run while this loop holds the
                ' calling thread; the loop ends only when code run from those messages clears
                ' UserContinue.
                Do While UserContinue
                    Application.DoEvents()
                Loop
            Else
                System.Threading.Thread.Sleep(5000)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Wait flag polled by ShowLicenses; setting it to False releases that loop.
    ''' </summary>
    Public Property UserContinue() As Boolean
        Get
            Return _userContinue
        End Get
        Set
            If Not Object.Equals(Value, _userContinue) Then
                _userContinue = Value
                OnPropertyChanged("UserContinue")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Runs activation through Protection.ShowActivation, then refreshes the status strip from the
    ''' new state, and raises ProtectionChanged through ShowLicenses(False), which does not wait.
    ''' </summary>
    Public Sub ShowActivationCommand(Parent As Form, showProtection As Protection.ShowProtection, programId As Integer, lizenzDbPfad As String, lizenzStrukturVersion As Integer, settingsProvider As IProtectionSettingsProvider, daysUntilInfo As Integer, daysUntilWarning As Integer)
        Protection.ShowActivation(Nothing, Parent, showProtection, programId, lizenzDbPfad, lizenzStrukturVersion, settingsProvider, daysUntilInfo, daysUntilWarning)
        ShowLizenzStatus()
        ShowLicenses(False)
    End Sub

    Private _statusIcon As Bitmap
    Public Property StatusIcon As Bitmap
        Get
            Return _statusIcon
        End Get
        Set
            If Not Object.Equals(Value, _Status) Then
                _statusIcon = Value
                OnPropertyChanged("StatusIcon")
            End If
        End Set
    End Property

    Private _statusIconVisible As Boolean
    Public Property StatusIconVisible As Boolean
        Get
            Return _statusIconVisible
        End Get
        Set
            If Not Object.Equals(Value, _Status) Then
                _statusIconVisible = Value
                OnPropertyChanged("StatusIconVisible")
            End If
        End Set
    End Property

    Private _StatusBackColor As Color
    ''' <summary>
    ''' Set from Footer and from ShowLizenzStatus; each change derives StatusForeColor through
    ''' GetIntensityBasedForeColor, so the text color follows the background without being set
    ''' separately.
    ''' </summary>
    Public Property StatusBackColor As Color
        Get
            Return _StatusBackColor
        End Get
        Set
            If Not Object.Equals(Value, _StatusBackColor) Then
                _StatusBackColor = Value
                OnPropertyChanged("StatusBackColor")
                StatusForeColor = GetIntensityBasedForeColor(Value)
            End If
        End Set
    End Property

    Private _StatusForeColor As Color
    Public Property StatusForeColor As Color
        Get
            Return _StatusForeColor
        End Get
        Set
            If Not Object.Equals(Value, _StatusForeColor) Then
                _StatusForeColor = Value
                OnPropertyChanged("StatusForeColor")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Applies icon, text and color for the computed state and returns that state to the caller. A
    ''' state not listed in the Select leaves the strip unchanged.
    ''' </summary>
    Private Function ShowLizenzStatus() As LizenzState
        Dim result As LizenzState = GetLizenzStatus()
        With result
            Dim eState As FLizenzsierung.ELizenzstatus = .State
            ' CInt rounds to the nearest whole day with ties to even: 2.6 days shows as 3 and 2.5
            ' as 2.
            Dim iDaysUntilExpired As Integer = CInt(.DaysUntilExpired)
            Dim dExpireDate As Date = .ExpireDate
            Select Case eState
                Case FLizenzsierung.ELizenzstatus.Lizenz_Unknown
                    StatusIcon = My.Resources.Lizenz_Unknown
                    StatusIconVisible = True
                    Status = "Fehler beim ermitteln der Aktivierung"
                    StatusBackColor = Color.NavajoWhite
                Case FLizenzsierung.ELizenzstatus.Lizenz_Ok
                    StatusIcon = My.Resources.Lizenz_Ok
                    StatusIconVisible = True
                    Status = "Aktivierung OK"
                    StatusBackColor = Color.LightGreen
                Case FLizenzsierung.ELizenzstatus.Lizenz_Info
                    StatusIcon = My.Resources.Lizenz_Info
                    StatusIconVisible = True
                    ' The d format gives the short date pattern of the current culture.
                    Status = $"Ablauf der Aktivierung in {iDaysUntilExpired} Tagen. ({dExpireDate:d})"
                    StatusBackColor = Color.NavajoWhite
                Case FLizenzsierung.ELizenzstatus.Lizenz_Attention
                    StatusIcon = My.Resources.Lizenz_Attention
                    StatusIconVisible = True
                    Status = $"Achtung! Die Aktivierung läuft in {iDaysUntilExpired} Tag/en ab! ({dExpireDate:d})"
                    StatusBackColor = Color.Salmon
                Case FLizenzsierung.ELizenzstatus.Lizenz_NoActivation
                    StatusIcon = My.Resources.Lizenz_NoActivation
                    StatusIconVisible = True
                    ' When the expiry equals Date.MinValue, the text omits the date; otherwise it
                    ' reports the expiry date as passed.
                    Status = If(dExpireDate = DateTime.MinValue, "Keine Aktivierung!", $"Aktivierung abgelaufen! ({dExpireDate:d})")
                    StatusBackColor = Color.Tomato
                Case FLizenzsierung.ELizenzstatus.Lizenz_KeineSeriennummer
                    StatusIcon = My.Resources.Lizenz_KeineSeriennummer
                    StatusIconVisible = True
                    Status = "Keine Seriennummer!"
                    StatusBackColor = Color.White
            End Select
        End With
        Return result
    End Function

    ''' <summary>
    ''' Classifies the remaining activation time against the thresholds that Initialize stored.
    ''' </summary>
    Private Function GetLizenzStatus() As LizenzState
        ' When Protection.w is Nothing, the result is Lizenz_Unknown with zero days and
        ' Date.MinValue.
        If Protection.w Is Nothing Then Return New LizenzState(FLizenzsierung.ELizenzstatus.Lizenz_Unknown, 0, Date.MinValue)
        With Protection.w
            Select Case .ProgrammModus
                ' These four modes return Lizenz_KeineSeriennummer without checking days; only
                ' other modes reach the date comparison.
                Case Protection.EProgrammModus.Vollversion, Protection.EProgrammModus.Aktivierung, Protection.EProgrammModus.Seriennummer, Protection.EProgrammModus.Demo
                    Return New LizenzState(FLizenzsierung.ELizenzstatus.Lizenz_KeineSeriennummer, 0, .AktivierungscodeAblauf)
                Case Else
                    ' OK
            End Select

            ' Days are fractional and measured from the local current time, so the state can
            ' change during a single day.
            Dim dateDiff As TimeSpan = .AktivierungscodeAblauf.Subtract(Date.Now)
            Dim iDaysUntil As Double = dateDiff.TotalDays
            ' Cases are tested in order. With _DaysUntilInfo 30 and _DaysUntilWarning 7: 45.2 days
            ' gives Ok, exactly 30 gives Info, exactly 7 gives Attention because Info needs more
            ' than 7, 0.5 gives Attention, and 0 or less gives NoActivation.
            Select Case True
                Case iDaysUntil > _DaysUntilInfo
                    Return New LizenzState(FLizenzsierung.ELizenzstatus.Lizenz_Ok, iDaysUntil, .AktivierungscodeAblauf)
                Case iDaysUntil <= _DaysUntilInfo And iDaysUntil > _DaysUntilWarning
                    Return New LizenzState(FLizenzsierung.ELizenzstatus.Lizenz_Info, iDaysUntil, .AktivierungscodeAblauf)
                Case iDaysUntil <= _DaysUntilWarning And iDaysUntil > 0
                    Return New LizenzState(FLizenzsierung.ELizenzstatus.Lizenz_Attention, iDaysUntil, .AktivierungscodeAblauf)
                Case iDaysUntil <= 0
                    Return New LizenzState(FLizenzsierung.ELizenzstatus.Lizenz_NoActivation, iDaysUntil, .AktivierungscodeAblauf)
                Case Else
                    Return New LizenzState(FLizenzsierung.ELizenzstatus.Lizenz_Unknown, 0, Date.MinValue)
            End Select
        End With
    End Function

End Class
