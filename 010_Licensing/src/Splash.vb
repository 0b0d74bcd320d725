''' <summary>
''' Shows a splash window with the application's identity, its license status and a table of
''' licensed modules and limits, plus buttons to continue or to open license activation. The
''' constructor passes layout, colors, texts and day thresholds to a SplashViewModel. SetBindings
''' then ties each control property to a view-model property, so later changes in the view model
''' update the form without code here. ShowLicenseValues builds the license table from Lizenz and
''' Protection.DemoLizenz, and it runs again whenever the view model raises ProtectionChanged.
''' HideMe, ShowMe and CloseMe let other threads drive the window by moving the call onto the UI
''' thread.
''' </summary>
Public NotInheritable Class Splash

    Inherits Form

    ''' <summary>
    ''' WithEvents lets the Handles clauses at the bottom receive ReportError and ProtectionChanged.
    ''' Every binding in SetBindings points at the instance created in the constructor, so assigning
    ''' a new instance later would leave the controls bound to the old one.
    ''' </summary>
    Public WithEvents ViewModel As SplashViewModel

    ''' <summary>
    ''' Licensing parameters from the constructor, kept so the activation button's handler can pass
    ''' them to ShowActivationCommand each time it is clicked.
    ''' </summary>
    Private _programId As Integer
    Private _lizenzDbPfad As String
    Private _lizenzStrukturVersion As Integer
    Private _settingsProvider As IProtectionSettingsProvider

#Region "show / close - safely"

    ''' <summary>
    ''' Delegate whose signature matches HideMe, so the method can pass itself to Invoke.
    ''' </summary>
    Public Delegate Sub HideMeCallback()

    ''' <summary>
    ''' Hides the window from any thread. From a worker thread it calls itself again through Invoke,
    ''' which blocks the caller until the UI thread has run it; on the UI thread it hides the window
    ''' directly.
    ''' </summary>
    Public Sub HideMe()
        If Me.InvokeRequired Then
            Invoke(New HideMeCallback(AddressOf HideMe))
        Else
            ' If Hide throws and the control now reports that a cross-thread call is required, the
            ' call is retried through Invoke. Any other failure is swallowed and the window stays
            ' as it was.
            Try
                Me.Hide()
            Catch ex As Exception
                If Me.InvokeRequired Then
                    Invoke(New HideMeCallback(AddressOf HideMe))
                End If
            End Try
        End If
    End Sub

    Public Delegate Sub ShowMeCallback()

    ''' <summary>
    ''' Same pattern as HideMe for showing the window; MyBase.Show calls the base Form's Show.
    ''' </summary>
    Public Sub ShowMe()
        If Me.InvokeRequired Then
            Invoke(New ShowMeCallback(AddressOf ShowMe))
        Else
            Try
                MyBase.Show()
            Catch ex As Exception
                If Me.InvokeRequired Then
                    Invoke(New ShowMeCallback(AddressOf ShowMe))
                End If
            End Try
        End If
    End Sub

    Public Delegate Sub CloseMeCallback()

    ''' <summary>
    ''' Same pattern for closing, so Close is only reached on the UI thread; a failure that is not a
    ''' cross-thread one is ignored.
    ''' </summary>
    Public Sub CloseMe()
        If Me.InvokeRequired Then
            Invoke(New CloseMeCallback(AddressOf CloseMe))
        Else
            Try
                Me.Close()
            Catch ex As Exception
                If Me.InvokeRequired Then
                    Invoke(New CloseMeCallback(AddressOf CloseMe))
                End If
            End Try
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Stores the licensing parameters and hands colors, images, texts and the day thresholds to
    ''' the view model. It then binds the controls, fills the license table and wires the two
    ''' buttons. The click lambda captures DaysUntilInfo and DaysUntilWarning, so every activation
    ''' call gets the same thresholds that Initialize received.
    ''' </summary>
    Public Sub New(SplashIcon As Icon,
                   ByVal DaysUntilInfo As Integer,
                   ByVal DaysUntilWarning As Integer,
                   ByVal BorderColor As Color,
                   ByVal Header As SplashViewModel.BackgroundProperties,
                   ByVal Body As SplashViewModel.BackgroundProperties,
                   ByVal Footer As SplashViewModel.BackgroundProperties,
                   ByVal ApplicationImage As Bitmap,
                   ByVal ApplicationSlogan As String,
                   programId As Integer,
                   lizenzDbPfad As String,
                   lizenzStrukturVersion As Integer,
                   settingsProvider As IProtectionSettingsProvider)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        _programId = programId
        _lizenzDbPfad = lizenzDbPfad
        _lizenzStrukturVersion = lizenzStrukturVersion
        _settingsProvider = settingsProvider
        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

        Try

            ' The window caption and the title label both use the assembly name rather than a
            ' title passed in by the caller.
            Me.Icon = SplashIcon
            Text = My.Application.Info.AssemblyName

            ViewModel = New SplashViewModel

            ' Each LabelProperties wraps one label so the view model can drive its text and
            ' layout. The version and revision labels get no text here, because SetBindings binds
            ' their text to ApplicationVersionAsString and ApplicationRevisionAsString. The icon
            ' set in the designer is copied into a new Bitmap, or Nothing is passed when the
            ' picture box has no image.
            ViewModel.Initialize(BorderColor, Header, Body, Footer, ApplicationImage,
                                 New SplashViewModel.LabelProperties(lblApplicationTitle) With {.Text = My.Application.Info.AssemblyName},
                                 New SplashViewModel.LabelProperties(lblApplicationSlogan) With {.Text = ApplicationSlogan},
                                 If(picApplicationIcon.Image Is Nothing, Nothing, New Bitmap(picApplicationIcon.Image)),
                                 New SplashViewModel.LabelProperties(lblApplicationVersion),
                                 New SplashViewModel.LabelProperties(lblApplicationRevision),
                                 My.Application.Info.Version,
                                 New SplashViewModel.LabelProperties(lblApplicationCopyright) With {.Text = My.Application.Info.Copyright},
                                 New SplashViewModel.LabelProperties(lblApplicationStatus) With {.Text = String.Empty},
                                 DaysUntilInfo,
                                 DaysUntilWarning)

            ' Runs after Initialize, so the view model already holds its values when the controls
            ' are bound to it.
            SetBindings()

            ShowLicenseValues()

            ' The handler reads the stored fields at click time and requests the activation view
            ' with ForceShowing, passing this form as the first argument.
            AddHandler btnAktivieren.Click, Sub(ByVal sender As System.Object, ByVal e As System.EventArgs)
                ViewModel.ShowActivationCommand(Me, Protection.ShowProtection.ForceShowing, _programId, _lizenzDbPfad, _lizenzStrukturVersion, _settingsProvider, DaysUntilInfo, DaysUntilWarning)
            End Sub
            ' Setting UserContinue to False hides both btnWeiter and btnAktivieren, because both
            ' buttons bind Visible to that property.
            AddHandler btnWeiter.Click, Sub() ViewModel.UserContinue = False

        Catch ex As Exception
            ' A failure during setup is shown in a message box instead of being thrown, so the
            ' constructor still returns a form even when setup stopped partway.
            MessageBox.Show(ex.ToString, My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

#Region "Binding"

    ''' <summary>
    ''' Row slots of the license table: Modul1 to Modul9 take the values 0 to 8 and Grenze1 to
    ''' Grenze9 take 9 to 17. Each block maps to license indexes 1 to 9 by subtracting its first
    ''' member and adding one.
    ''' </summary>
    Private Enum ERows
        Modul1 = 0
        Modul2
        Modul3
        Modul4
        Modul5
        Modul6
        Modul7
        Modul8
        Modul9

        Grenze1
        Grenze2
        Grenze3
        Grenze4
        Grenze5
        Grenze6
        Grenze7
        Grenze8
        Grenze9
    End Enum

    ''' <summary>
    ''' Column names of the license table, numbered 0 to 3; ShowLicenseValues places labels only in
    ''' columns 0 and 1.
    ''' </summary>
    Private Enum EColumns
        ModulGrenze
        Beschreibung
        Wert
        Funktion
    End Enum

    ''' <summary>
    ''' Binds each visual property of the form to a ViewModel property, with updates on property
    ''' change. NameOf turns a renamed or removed view-model property into a compile error instead
    ''' of a mismatched name string.
    ''' </summary>
    Private Sub SetBindings()

        ' The form's own BackColor is bound to the border color, separately from the header, body
        ' and footer panel colors bound below.
        DataBindings.Add(
            New PropertyBinding(
                "BackColor",
                ViewModel,
                NameOf(SplashViewModel.BorderColor),
                False,
                DataSourceUpdateMode.OnPropertyChanged))

        pnlHeader.DataBindings.Add(
            New PropertyBinding(
                "BackColor",
                ViewModel,
                NameOf(SplashViewModel.HeaderBackColor),
                False,
                DataSourceUpdateMode.OnPropertyChanged))

        pnlBody.DataBindings.Add(
            New PropertyBinding(
                "BackColor",
                ViewModel,
                NameOf(SplashViewModel.BodyBackColor),
                False,
                DataSourceUpdateMode.OnPropertyChanged))

        pnlFooter.DataBindings.Add(
            New PropertyBinding(
                "BackColor",
                ViewModel,
                NameOf(SplashViewModel.FooterBackColor),
                False,
                DataSourceUpdateMode.OnPropertyChanged))

        picApplicationImage.DataBindings.Add(
            New PropertyBinding(
                "Image",
                ViewModel,
                NameOf(SplashViewModel.ApplicationImage),
                False,
                DataSourceUpdateMode.OnPropertyChanged))

        ' Each text label takes its Text, Location, Size and TextAlign from the view model, so the
        ' view model decides where the label sits and how its text is aligned.
        lblApplicationTitle.DataBindings.Add(
            New PropertyBinding(
                "Text",
                ViewModel,
                NameOf(SplashViewModel.ApplicationTitle),
                False,
                DataSourceUpdateMode.OnPropertyChanged))
        lblApplicationTitle.DataBindings.Add(
            New PropertyBinding(
                "Location",
                ViewModel,
                NameOf(SplashViewModel.ApplicationTitleLocation),
                False,
                DataSourceUpdateMode.OnPropertyChanged))
        lblApplicationTitle.DataBindings.Add(
            New PropertyBinding(
                "Size",
                ViewModel,
                NameOf(SplashViewModel.ApplicationTitleSize),
                False,
                DataSourceUpdateMode.OnPropertyChanged))
        lblApplicationTitle.DataBindings.Add(
            New PropertyBinding(
                "TextAlign",
                ViewModel,
                NameOf(SplashViewModel.ApplicationTitleTextAlign),
                False,
                DataSourceUpdateMode.OnPropertyChanged))

        lblApplicationSlogan.DataBindings.Add(
            New PropertyBinding(
                "Text",
                ViewModel,
                NameOf(SplashViewModel.ApplicationSlogan),
                False,
                DataSourceUpdateMode.OnPropertyChanged))
        lblApplicationSlogan.DataBindings.Add(
            New PropertyBinding(
                "Location",
                ViewModel,
                NameOf(SplashViewModel.ApplicationSloganLocation),
                False,
                DataSourceUpdateMode.OnPropertyChanged))
        lblApplicationSlogan.DataBindings.Add(
            New PropertyBinding(
                "Size",
                ViewModel,
                NameOf(SplashViewModel.ApplicationSloganSize),
                False,
                DataSourceUpdateMode.OnPropertyChanged))
        lblApplicationSlogan.DataBindings.Add(
            New PropertyBinding(
                "TextAlign",
                ViewModel,
                NameOf(SplashViewModel.ApplicationSloganTextAlign),
                False,
                DataSourceUpdateMode.OnPropertyChanged))

        picApplicationIcon.DataBindings.Add(
            New PropertyBinding(
                "Image",
                ViewModel,
                NameOf(SplashViewModel.ApplicationIcon),
                False,
                DataSourceUpdateMode.OnPropertyChanged))

        lblApplicationVersion.DataBindings.Add(
            New PropertyBinding(
                "Text",
                ViewModel,
                NameOf(SplashViewModel.ApplicationVersionAsString),
                False,
                DataSourceUpdateMode.OnPropertyChanged))
        ' ApplicationversionLocation is written with a lowercase v, and NameOf only compiles
        ' because the view model member has exactly that spelling.
        lblApplicationVersion.DataBindings.Add(
            New PropertyBinding(
                "Location",
                ViewModel,
                NameOf(SplashViewModel.ApplicationversionLocation),
                False,
                DataSourceUpdateMode.OnPropertyChanged))
        lblApplicationVersion.DataBindings.Add(
            New PropertyBinding(
                "Size",
                ViewModel,
                NameOf(SplashViewModel.ApplicationVersionSize),
                False,
                DataSourceUpdateMode.OnPropertyChanged))
        lblApplicationVersion.DataBindings.Add(
            New PropertyBinding(
                "TextAlign",
                ViewModel,
                NameOf(SplashViewModel.ApplicationVersionTextAlign),
                False,
                DataSourceUpdateMode.OnPropertyChanged))

        lblApplicationRevision.DataBindings.Add(
            New PropertyBinding(
                "Text",
                ViewModel,
                NameOf(SplashViewModel.ApplicationRevisionAsString),
                False,
                DataSourceUpdateMode.OnPropertyChanged))
        lblApplicationRevision.DataBindings.Add(
            New PropertyBinding(
                "Location",
                ViewModel,
                NameOf(SplashViewModel.ApplicationRevisionLocation),
                False,
                DataSourceUpdateMode.OnPropertyChanged))
        lblApplicationRevision.DataBindings.Add(
            New PropertyBinding(
                "Size",
                ViewModel,
                NameOf(SplashViewModel.ApplicationRevisionSize),
                False,
                DataSourceUpdateMode.OnPropertyChanged))
        lblApplicationRevision.DataBindings.Add(
            New PropertyBinding(
                "TextAlign",
                ViewModel,
                NameOf(SplashViewModel.ApplicationRevisionTextAlign),
                False,
                DataSourceUpdateMode.OnPropertyChanged))

        lblApplicationCopyright.DataBindings.Add(
            New PropertyBinding(
                "Text",
                ViewModel,
                NameOf(SplashViewModel.ApplicationCopyright),
                False,
                DataSourceUpdateMode.OnPropertyChanged))
        lblApplicationCopyright.DataBindings.Add(
            New PropertyBinding(
                "Location",
                ViewModel,
                NameOf(SplashViewModel.ApplicationCopyrightLocation),
                False,
                DataSourceUpdateMode.OnPropertyChanged))
        lblApplicationCopyright.DataBindings.Add(
            New PropertyBinding(
                "Size",
                ViewModel,
                NameOf(SplashViewModel.ApplicationCopyrightSize),
                False,
                DataSourceUpdateMode.OnPropertyChanged))
        lblApplicationCopyright.DataBindings.Add(
            New PropertyBinding(
                "TextAlign",
                ViewModel,
                NameOf(SplashViewModel.ApplicationCopyrightTextAlign),
                False,
                DataSourceUpdateMode.OnPropertyChanged))

        ' The status label is the only label that also binds ForeColor. StatusForeColor is shared
        ' with both buttons, so the status text and the buttons change color together.
        lblApplicationStatus.DataBindings.Add(
            New PropertyBinding(
                "Text",
                ViewModel,
                NameOf(SplashViewModel.Status),
                False,
                DataSourceUpdateMode.OnPropertyChanged))
        lblApplicationStatus.DataBindings.Add(
            New PropertyBinding(
                "Location",
                ViewModel,
                NameOf(SplashViewModel.StatusLocation),
                False,
                DataSourceUpdateMode.OnPropertyChanged))
        lblApplicationStatus.DataBindings.Add(
            New PropertyBinding(
                "Size",
                ViewModel,
                NameOf(SplashViewModel.StatusSize),
                False,
                DataSourceUpdateMode.OnPropertyChanged))
        lblApplicationStatus.DataBindings.Add(
            New PropertyBinding(
                "TextAlign",
                ViewModel,
                NameOf(SplashViewModel.StatusTextAlign),
                False,
                DataSourceUpdateMode.OnPropertyChanged))
        lblApplicationStatus.DataBindings.Add(
            New PropertyBinding(
                "ForeColor",
                ViewModel,
                NameOf(SplashViewModel.StatusForeColor),
                False,
                DataSourceUpdateMode.OnPropertyChanged))

        ' Both buttons bind Visible to UserContinue and share the status back and fore colors, so
        ' they appear, disappear and change color as a pair.
        btnAktivieren.DataBindings.Add(
            New PropertyBinding(
                "Visible",
                ViewModel,
                NameOf(SplashViewModel.UserContinue),
                False,
                DataSourceUpdateMode.OnPropertyChanged))
        btnAktivieren.DataBindings.Add(
            New PropertyBinding(
                "BackColor",
                ViewModel,
                NameOf(SplashViewModel.StatusBackColor),
                False,
                DataSourceUpdateMode.OnPropertyChanged))
        btnAktivieren.DataBindings.Add(
            New PropertyBinding(
                "ForeColor",
                ViewModel,
                NameOf(SplashViewModel.StatusForeColor),
                False,
                DataSourceUpdateMode.OnPropertyChanged))

        btnWeiter.DataBindings.Add(
            New PropertyBinding(
                "Visible",
                ViewModel,
                NameOf(SplashViewModel.UserContinue),
                False,
                DataSourceUpdateMode.OnPropertyChanged))
        btnWeiter.DataBindings.Add(
            New PropertyBinding(
                "BackColor",
                ViewModel,
                NameOf(SplashViewModel.StatusBackColor),
                False,
                DataSourceUpdateMode.OnPropertyChanged))
        btnWeiter.DataBindings.Add(
            New PropertyBinding(
                "ForeColor",
                ViewModel,
                NameOf(SplashViewModel.StatusForeColor),
                False,
                DataSourceUpdateMode.OnPropertyChanged))

        ' The status picture takes its image and its visibility from separate view-model
        ' properties, so the icon can be hidden while an image is still assigned.
        picStatus.DataBindings.Add(
            New PropertyBinding(
                "Image",
                ViewModel,
                NameOf(SplashViewModel.StatusIcon),
                False,
                DataSourceUpdateMode.OnPropertyChanged))
        picStatus.DataBindings.Add(
            New PropertyBinding(
                "Visible",
                ViewModel,
                NameOf(SplashViewModel.StatusIconVisible),
                False,
                DataSourceUpdateMode.OnPropertyChanged))

    End Sub

    ''' <summary>
    ''' Rebuilds the license table from scratch: it clears the table, then adds one
    ''' description/value label pair for each module and each limit. ProtectionChanged calls it
    ''' again, and clearing the controls first keeps entries from being duplicated.
    ''' </summary>
    Private Sub ShowLicenseValues()
        Try

            ' Demo mode depends only on whether Protection.DemoLizenz is set; outside demo mode
            ' all nine modules and nine limits are listed.
            Dim isModeDemo = (Protection.DemoLizenz IsNot Nothing)

            '############################################################################
            ' Module
            '############################################################################

            tlpLicenses.Visible = True
            ' Layout stays suspended while up to 36 labels are added (18 entries times two
            ' columns) and resumes in the Finally block, so the table is laid out once instead of
            ' once per label.
            tlpLicenses.SuspendLayout()
            tlpLicenses.Controls.Clear()

            tlpLicenses.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 80))
            tlpLicenses.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 20))

            tlpLicenses.RowCount = 0

            For r As Integer = ERows.Modul1 To ERows.Modul9

                ' Converts the row slot to the 1-based module index used by Lizenz and DemoLizenz:
                ' Modul1 (0) gives 1 and Modul9 (8) gives 9.
                Dim l As Integer = r - ERows.Modul1 + 1

                ' In demo mode, a module that the demo license marks as not visible gets no row
                ' and no labels.
                If isModeDemo Then
                    With Protection.DemoLizenz.Modul(l)
                        If Not .IstSichtbar Then
                            Continue For
                        End If
                    End With
                End If

                ' Each entry that is shown gets an auto-sized row, so the row grows to fit its
                ' labels.
                tlpLicenses.RowStyles.Add(New RowStyle(SizeType.AutoSize))
                ' True selects modules in GetDescription and GetValueDescription; the description
                ' goes into column 0 and the value into column 1.
                tlpLicenses.Controls.Add(New Label With {.Text = Lizenz.GetDescription(True, l), .Anchor = AnchorStyles.Top Or AnchorStyles.Left, .AutoSize = True}, 0, tlpLicenses.RowCount - 1)
                tlpLicenses.Controls.Add(New Label With {.Text = Lizenz.GetValueDescription(True, l), .Anchor = AnchorStyles.Top Or AnchorStyles.Left, .AutoSize = True}, 1, tlpLicenses.RowCount - 1)

            Next

            '############################################################################
            ' Grenzen
            '############################################################################

            For r As Integer = ERows.Grenze1 To ERows.Grenze9

                ' Same conversion for limits: Grenze1 (9) gives 1 and Grenze3 (11) gives 11 - 9 +
                ' 1 = 3.
                Dim l As Integer = r - ERows.Grenze1 + 1

                ' In demo mode, limits are filtered by their own visibility flag in
                ' DemoLizenz.Grenze, independent of the modules.
                If isModeDemo Then
                    With Protection.DemoLizenz.Grenze(l)
                        If Not .IstSichtbar Then
                            Continue For
                        End If
                    End With
                End If

                tlpLicenses.RowStyles.Add(New RowStyle(SizeType.AutoSize))
                ' False selects limits instead of modules, with the same index range 1 to 9.
                tlpLicenses.Controls.Add(New Label With {.Text = Lizenz.GetDescription(False, l), .Anchor = AnchorStyles.Top Or AnchorStyles.Left, .AutoSize = True}, 0, tlpLicenses.RowCount - 1)
                tlpLicenses.Controls.Add(New Label With {.Text = Lizenz.GetValueDescription(False, l), .Anchor = AnchorStyles.Top Or AnchorStyles.Left, .AutoSize = True}, 1, tlpLicenses.RowCount - 1)

            Next

            ' Auto sizing is turned on after the rows exist, so the panel sizes itself to the
            ' finished table.
            tlpLicenses.AutoSize = True

        Catch ex As Exception
            MessageBox.Show(ex.ToString, My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Runs even when building the table failed, so layout is resumed and the table is
            ' repainted with whatever rows were added.
            tlpLicenses.ResumeLayout()
            tlpLicenses.Refresh()
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Shows errors reported by the view model in a message box titled with the assembly name.
    ''' </summary>
    Private Sub ViewModel_ReportError(message As String) Handles ViewModel.ReportError
        MessageBox.Show(message, My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    ''' <summary>
    ''' Rebuilds the license table when the protection state changes, so the modules and limits
    ''' shown match the new license.
    ''' </summary>
    Private Sub ViewModel_ProtectionChanged(sender As Object, e As EventArgs) Handles ViewModel.ProtectionChanged
        ShowLicenseValues()
    End Sub

End Class
