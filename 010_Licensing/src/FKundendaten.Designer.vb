<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FKundendaten
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FKundendaten))
        Dim Appearance23 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Me.dtpBis2 = New System.Windows.Forms.DateTimePicker()
        Me.dtpBis1 = New System.Windows.Forms.DateTimePicker()
        Me.dtpVon2 = New System.Windows.Forms.DateTimePicker()
        Me.dtpVon1 = New System.Windows.Forms.DateTimePicker()
        Me.Label1 = New Infragistics.Win.Misc.UltraLabel()
        Me.Label22 = New Infragistics.Win.Misc.UltraLabel()
        Me.Label2 = New Infragistics.Win.Misc.UltraLabel()
        Me.txtFirma = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.Label20 = New Infragistics.Win.Misc.UltraLabel()
        Me.Label3 = New Infragistics.Win.Misc.UltraLabel()
        Me.Label19 = New Infragistics.Win.Misc.UltraLabel()
        Me.Label4 = New Infragistics.Win.Misc.UltraLabel()
        Me.Label18 = New Infragistics.Win.Misc.UltraLabel()
        Me.txtStraße = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.Label17 = New Infragistics.Win.Misc.UltraLabel()
        Me.txtOrt = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.txtPLZ = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.Label5 = New Infragistics.Win.Misc.UltraLabel()
        Me.txtNotiz = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.Label6 = New Infragistics.Win.Misc.UltraLabel()
        Me.Label16 = New Infragistics.Win.Misc.UltraLabel()
        Me.txtAnsprechpartner = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.txtKundennummer = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.Label7 = New Infragistics.Win.Misc.UltraLabel()
        Me.Label15 = New Infragistics.Win.Misc.UltraLabel()
        Me.txtServicevertragsnummer = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.Label8 = New Infragistics.Win.Misc.UltraLabel()
        Me.Label14 = New Infragistics.Win.Misc.UltraLabel()
        Me.txtEmail = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.Label9 = New Infragistics.Win.Misc.UltraLabel()
        Me.Label13 = New Infragistics.Win.Misc.UltraLabel()
        Me.txtFax = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.Label10 = New Infragistics.Win.Misc.UltraLabel()
        Me.Label12 = New Infragistics.Win.Misc.UltraLabel()
        Me.txtTelefon1 = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.txtTelefon2 = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.Label11 = New Infragistics.Win.Misc.UltraLabel()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.picLogo = New Infragistics.Win.UltraWinEditors.UltraPictureBox()
        Me.UltraLabel1 = New Infragistics.Win.Misc.UltraLabel()
        Me.UltraPanel1 = New Infragistics.Win.Misc.UltraPanel()
        Me.UltraLabel2 = New Infragistics.Win.Misc.UltraLabel()
        CType(Me.txtFirma, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtStraße, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtOrt, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPLZ, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtNotiz, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAnsprechpartner, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtKundennummer, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtServicevertragsnummer, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEmail, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFax, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTelefon1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTelefon2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UltraPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'dtpBis2
        '
        Me.dtpBis2.CustomFormat = "HH:mm"
        Me.dtpBis2.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpBis2.Location = New System.Drawing.Point(470, 321)
        Me.dtpBis2.Name = "dtpBis2"
        Me.dtpBis2.ShowUpDown = True
        Me.dtpBis2.Size = New System.Drawing.Size(59, 20)
        Me.dtpBis2.TabIndex = 15
        Me.dtpBis2.Value = New Date(2006, 8, 11, 17, 0, 0, 0)
        '
        'dtpBis1
        '
        Me.dtpBis1.CustomFormat = "HH:mm"
        Me.dtpBis1.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpBis1.Location = New System.Drawing.Point(228, 321)
        Me.dtpBis1.Name = "dtpBis1"
        Me.dtpBis1.ShowUpDown = True
        Me.dtpBis1.Size = New System.Drawing.Size(59, 20)
        Me.dtpBis1.TabIndex = 13
        Me.dtpBis1.Value = New Date(2006, 8, 11, 13, 0, 0, 0)
        '
        'dtpVon2
        '
        Me.dtpVon2.CustomFormat = "HH:mm"
        Me.dtpVon2.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpVon2.Location = New System.Drawing.Point(379, 321)
        Me.dtpVon2.Name = "dtpVon2"
        Me.dtpVon2.ShowUpDown = True
        Me.dtpVon2.Size = New System.Drawing.Size(59, 20)
        Me.dtpVon2.TabIndex = 14
        Me.dtpVon2.Value = New Date(2006, 8, 11, 15, 0, 0, 0)
        '
        'dtpVon1
        '
        Me.dtpVon1.CustomFormat = "HH:mm"
        Me.dtpVon1.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpVon1.Location = New System.Drawing.Point(133, 321)
        Me.dtpVon1.Name = "dtpVon1"
        Me.dtpVon1.ShowUpDown = True
        Me.dtpVon1.Size = New System.Drawing.Size(59, 20)
        Me.dtpVon1.TabIndex = 12
        Me.dtpVon1.Value = New Date(2006, 8, 11, 9, 0, 0, 0)
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Label1.Location = New System.Drawing.Point(76, 46)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(470, 14)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Diese Angaben sollen unseren Supportmitarbeiten bei der Beantwortung Ihrer Fragen" & _
    " helfen."
        Me.Label1.UseAppStyling = False
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label22.ForeColor = System.Drawing.Color.Red
        Me.Label22.Location = New System.Drawing.Point(104, 397)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(186, 14)
        Me.Label22.TabIndex = 40
        Me.Label22.Text = "* Diese Angaben sind Pflichtfelder."
        Me.Label22.UseAppStyling = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(13, 89)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(36, 14)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Firma:"
        Me.Label2.UseAppStyling = False
        '
        'txtFirma
        '
        Me.txtFirma.Location = New System.Drawing.Point(104, 86)
        Me.txtFirma.Name = "txtFirma"
        Me.txtFirma.Size = New System.Drawing.Size(425, 21)
        Me.txtFirma.TabIndex = 0
        Me.txtFirma.UseAppStyling = False
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label20.ForeColor = System.Drawing.Color.Red
        Me.Label20.Location = New System.Drawing.Point(535, 90)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(11, 17)
        Me.Label20.TabIndex = 38
        Me.Label20.Text = "*"
        Me.Label20.UseAppStyling = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(13, 115)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(41, 14)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "Straße:"
        Me.Label3.UseAppStyling = False
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label19.ForeColor = System.Drawing.Color.Red
        Me.Label19.Location = New System.Drawing.Point(535, 272)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(11, 17)
        Me.Label19.TabIndex = 37
        Me.Label19.Text = "*"
        Me.Label19.UseAppStyling = False
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(13, 141)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(47, 14)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "PLZ/Ort:"
        Me.Label4.UseAppStyling = False
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.ForeColor = System.Drawing.Color.Red
        Me.Label18.Location = New System.Drawing.Point(535, 220)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(11, 17)
        Me.Label18.TabIndex = 36
        Me.Label18.Text = "*"
        Me.Label18.UseAppStyling = False
        '
        'txtStraße
        '
        Me.txtStraße.Location = New System.Drawing.Point(104, 112)
        Me.txtStraße.Name = "txtStraße"
        Me.txtStraße.Size = New System.Drawing.Size(425, 21)
        Me.txtStraße.TabIndex = 1
        Me.txtStraße.UseAppStyling = False
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.ForeColor = System.Drawing.Color.Red
        Me.Label17.Location = New System.Drawing.Point(535, 194)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(11, 17)
        Me.Label17.TabIndex = 35
        Me.Label17.Text = "*"
        Me.Label17.UseAppStyling = False
        '
        'txtOrt
        '
        Me.txtOrt.Location = New System.Drawing.Point(174, 138)
        Me.txtOrt.Name = "txtOrt"
        Me.txtOrt.Size = New System.Drawing.Size(355, 21)
        Me.txtOrt.TabIndex = 3
        Me.txtOrt.UseAppStyling = False
        '
        'txtPLZ
        '
        Me.txtPLZ.Location = New System.Drawing.Point(104, 138)
        Me.txtPLZ.Name = "txtPLZ"
        Me.txtPLZ.Size = New System.Drawing.Size(64, 21)
        Me.txtPLZ.TabIndex = 2
        Me.txtPLZ.UseAppStyling = False
        '
        'btnSave
        '
        Me.btnSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSave.Enabled = False
        Me.btnSave.Image = CType(resources.GetObject("btnSave.Image"), System.Drawing.Image)
        Me.btnSave.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnSave.Location = New System.Drawing.Point(356, 397)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(88, 25)
        Me.btnSave.TabIndex = 16
        Me.btnSave.Text = "Speichern"
        Me.btnSave.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(13, 193)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(91, 14)
        Me.Label5.TabIndex = 8
        Me.Label5.Text = "Ansprechpartner:"
        Me.Label5.UseAppStyling = False
        '
        'txtNotiz
        '
        Me.txtNotiz.Location = New System.Drawing.Point(104, 349)
        Me.txtNotiz.Multiline = True
        Me.txtNotiz.Name = "txtNotiz"
        Me.txtNotiz.Size = New System.Drawing.Size(425, 42)
        Me.txtNotiz.TabIndex = 11
        Me.txtNotiz.UseAppStyling = False
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(13, 167)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(61, 14)
        Me.Label6.TabIndex = 9
        Me.Label6.Text = "Kunden Nr:"
        Me.Label6.UseAppStyling = False
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(13, 352)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(33, 14)
        Me.Label16.TabIndex = 31
        Me.Label16.Text = "Notiz:"
        Me.Label16.UseAppStyling = False
        '
        'txtAnsprechpartner
        '
        Me.txtAnsprechpartner.Location = New System.Drawing.Point(104, 190)
        Me.txtAnsprechpartner.Name = "txtAnsprechpartner"
        Me.txtAnsprechpartner.Size = New System.Drawing.Size(425, 21)
        Me.txtAnsprechpartner.TabIndex = 6
        Me.txtAnsprechpartner.UseAppStyling = False
        '
        'txtKundennummer
        '
        Me.txtKundennummer.Location = New System.Drawing.Point(104, 164)
        Me.txtKundennummer.Name = "txtKundennummer"
        Me.txtKundennummer.Size = New System.Drawing.Size(64, 21)
        Me.txtKundennummer.TabIndex = 4
        Me.txtKundennummer.UseAppStyling = False
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(174, 167)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(104, 14)
        Me.Label7.TabIndex = 12
        Me.Label7.Text = "Servicevertrags Nr.:"
        Me.Label7.UseAppStyling = False
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(444, 324)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(20, 14)
        Me.Label15.TabIndex = 28
        Me.Label15.Text = "Bis"
        Me.Label15.UseAppStyling = False
        '
        'txtServicevertragsnummer
        '
        Me.txtServicevertragsnummer.Location = New System.Drawing.Point(284, 164)
        Me.txtServicevertragsnummer.Name = "txtServicevertragsnummer"
        Me.txtServicevertragsnummer.Size = New System.Drawing.Size(245, 21)
        Me.txtServicevertragsnummer.TabIndex = 5
        Me.txtServicevertragsnummer.UseAppStyling = False
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(13, 219)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(36, 14)
        Me.Label8.TabIndex = 14
        Me.Label8.Text = "Email:"
        Me.Label8.UseAppStyling = False
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(198, 324)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(20, 14)
        Me.Label14.TabIndex = 26
        Me.Label14.Text = "Bis"
        Me.Label14.UseAppStyling = False
        '
        'txtEmail
        '
        Me.txtEmail.Location = New System.Drawing.Point(104, 216)
        Me.txtEmail.Name = "txtEmail"
        Me.txtEmail.Size = New System.Drawing.Size(425, 21)
        Me.txtEmail.TabIndex = 7
        Me.txtEmail.UseAppStyling = False
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(13, 245)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(26, 14)
        Me.Label9.TabIndex = 16
        Me.Label9.Text = "Fax:"
        Me.Label9.UseAppStyling = False
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(349, 324)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(24, 14)
        Me.Label13.TabIndex = 24
        Me.Label13.Text = "Von"
        Me.Label13.UseAppStyling = False
        '
        'txtFax
        '
        Me.txtFax.Location = New System.Drawing.Point(104, 242)
        Me.txtFax.Name = "txtFax"
        Me.txtFax.Size = New System.Drawing.Size(425, 21)
        Me.txtFax.TabIndex = 8
        Me.txtFax.UseAppStyling = False
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(13, 271)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(54, 14)
        Me.Label10.TabIndex = 18
        Me.Label10.Text = "Telefon 1:"
        Me.Label10.UseAppStyling = False
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(104, 324)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(24, 14)
        Me.Label12.TabIndex = 22
        Me.Label12.Text = "Von"
        Me.Label12.UseAppStyling = False
        '
        'txtTelefon1
        '
        Me.txtTelefon1.Location = New System.Drawing.Point(104, 268)
        Me.txtTelefon1.Name = "txtTelefon1"
        Me.txtTelefon1.Size = New System.Drawing.Size(425, 21)
        Me.txtTelefon1.TabIndex = 9
        Me.txtTelefon1.UseAppStyling = False
        '
        'txtTelefon2
        '
        Me.txtTelefon2.Location = New System.Drawing.Point(104, 294)
        Me.txtTelefon2.Name = "txtTelefon2"
        Me.txtTelefon2.Size = New System.Drawing.Size(425, 21)
        Me.txtTelefon2.TabIndex = 10
        Me.txtTelefon2.UseAppStyling = False
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(13, 297)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(54, 14)
        Me.Label11.TabIndex = 20
        Me.Label11.Text = "Telefon 2:"
        Me.Label11.UseAppStyling = False
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.Image = CType(resources.GetObject("btnClose.Image"), System.Drawing.Image)
        Me.btnClose.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnClose.Location = New System.Drawing.Point(458, 397)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(88, 25)
        Me.btnClose.TabIndex = 3
        Me.btnClose.Text = "Schließen"
        Me.btnClose.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'picLogo
        '
        Appearance23.BackColor = System.Drawing.Color.Transparent
        Me.picLogo.Appearance = Appearance23
        Me.picLogo.BackColor = System.Drawing.Color.Transparent
        Me.picLogo.BorderShadowColor = System.Drawing.Color.Empty
        Me.picLogo.Image = CType(resources.GetObject("picLogo.Image"), Object)
        Me.picLogo.Location = New System.Drawing.Point(22, 8)
        Me.picLogo.Name = "picLogo"
        Me.picLogo.Size = New System.Drawing.Size(48, 48)
        Me.picLogo.TabIndex = 4
        Me.picLogo.UseAppStyling = False
        '
        'UltraLabel1
        '
        Appearance2.BackColor = System.Drawing.Color.Transparent
        Appearance2.FontData.SizeInPoints = 20.0!
        Me.UltraLabel1.Appearance = Appearance2
        Me.UltraLabel1.AutoSize = True
        Me.UltraLabel1.Location = New System.Drawing.Point(76, 8)
        Me.UltraLabel1.Name = "UltraLabel1"
        Me.UltraLabel1.Size = New System.Drawing.Size(171, 34)
        Me.UltraLabel1.TabIndex = 41
        Me.UltraLabel1.Text = "Kontaktdaten"
        Me.UltraLabel1.UseAppStyling = False
        '
        'UltraPanel1
        '
        Appearance1.BackColor = System.Drawing.Color.DarkGray
        Me.UltraPanel1.Appearance = Appearance1
        Me.UltraPanel1.Location = New System.Drawing.Point(12, 66)
        Me.UltraPanel1.Name = "UltraPanel1"
        Me.UltraPanel1.Size = New System.Drawing.Size(534, 10)
        Me.UltraPanel1.TabIndex = 42
        Me.UltraPanel1.UseAppStyling = False
        '
        'UltraLabel2
        '
        Me.UltraLabel2.AutoSize = True
        Me.UltraLabel2.Location = New System.Drawing.Point(12, 324)
        Me.UltraLabel2.Name = "UltraLabel2"
        Me.UltraLabel2.Size = New System.Drawing.Size(62, 14)
        Me.UltraLabel2.TabIndex = 43
        Me.UltraLabel2.Text = "Bürozeiten:"
        Me.UltraLabel2.UseAppStyling = False
        '
        'FKundendaten
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(560, 434)
        Me.Controls.Add(Me.UltraLabel2)
        Me.Controls.Add(Me.UltraPanel1)
        Me.Controls.Add(Me.UltraLabel1)
        Me.Controls.Add(Me.dtpBis2)
        Me.Controls.Add(Me.picLogo)
        Me.Controls.Add(Me.dtpBis1)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.dtpVon2)
        Me.Controls.Add(Me.dtpVon1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.Label22)
        Me.Controls.Add(Me.txtTelefon2)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtTelefon1)
        Me.Controls.Add(Me.txtFirma)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.Label20)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtFax)
        Me.Controls.Add(Me.Label19)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.Label18)
        Me.Controls.Add(Me.txtEmail)
        Me.Controls.Add(Me.txtStraße)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.Label17)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.txtOrt)
        Me.Controls.Add(Me.txtServicevertragsnummer)
        Me.Controls.Add(Me.txtPLZ)
        Me.Controls.Add(Me.Label15)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtKundennummer)
        Me.Controls.Add(Me.txtNotiz)
        Me.Controls.Add(Me.txtAnsprechpartner)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label16)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FKundendaten"
        Me.ShowIcon = False
        Me.Text = "Meine Kontaktdaten"
        CType(Me.txtFirma, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtStraße, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtOrt, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPLZ, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtNotiz, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAnsprechpartner, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtKundennummer, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtServicevertragsnummer, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEmail, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtFax, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTelefon1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTelefon2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UltraPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents dtpBis2 As System.Windows.Forms.DateTimePicker
    Friend WithEvents dtpBis1 As System.Windows.Forms.DateTimePicker
    Friend WithEvents dtpVon2 As System.Windows.Forms.DateTimePicker
    Friend WithEvents dtpVon1 As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label1 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents Label22 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents Label2 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents txtFirma As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents Label20 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents Label3 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents Label19 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents Label4 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents Label18 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents txtStraße As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents Label17 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents txtOrt As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents txtPLZ As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents Label5 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents txtNotiz As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents Label6 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents Label16 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents txtAnsprechpartner As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents txtKundennummer As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents Label7 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents Label15 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents txtServicevertragsnummer As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents Label8 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents Label14 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents txtEmail As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents Label9 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents Label13 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents txtFax As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents Label10 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents Label12 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents txtTelefon1 As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents txtTelefon2 As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents Label11 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents picLogo As Infragistics.Win.UltraWinEditors.UltraPictureBox
    Friend WithEvents UltraLabel1 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents UltraPanel1 As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents UltraLabel2 As Infragistics.Win.Misc.UltraLabel
End Class
