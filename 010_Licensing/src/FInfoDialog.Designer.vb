<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FInfoDialog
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
      Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
      Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
      Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
      Dim Appearance4 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
      Dim Appearance5 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
      Dim Appearance6 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
      Dim Appearance7 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
      Dim Appearance8 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
      Dim Appearance9 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
      Dim Appearance10 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
      Dim Appearance11 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
      Dim Appearance12 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
      Dim Appearance13 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
      Dim Appearance14 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
      Dim Appearance15 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
      Dim Appearance16 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
      Dim Appearance17 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
      Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FInfoDialog))
      Dim Appearance18 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
      Dim Appearance19 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
      Dim Appearance20 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
      Dim Appearance21 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
      Dim Appearance22 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
      Dim Appearance23 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
      Dim Appearance24 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
      Dim Appearance25 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
      Dim Appearance26 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
      Dim Appearance27 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
      Dim Appearance28 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
      Dim Appearance29 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
      Dim Appearance30 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
      Dim Appearance31 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
      Dim Appearance32 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
      Dim Appearance33 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
      Dim Appearance34 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
      Dim Appearance35 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
      Dim Appearance36 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
      Dim Appearance37 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
      Dim Appearance38 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
      Me.UltraGroupBox4 = New Infragistics.Win.Misc.UltraGroupBox()
      Me.lblDBPath = New Infragistics.Win.Misc.UltraLabel()
      Me.UltraLabel20 = New Infragistics.Win.Misc.UltraLabel()
      Me.lblProgramPath = New Infragistics.Win.Misc.UltraLabel()
      Me.UltraLabel22 = New Infragistics.Win.Misc.UltraLabel()
      Me.ugrpYourData = New Infragistics.Win.Misc.UltraGroupBox()
      Me.ulblSeriennummer = New Infragistics.Win.Misc.UltraLabel()
      Me.UltraLabel13 = New Infragistics.Win.Misc.UltraLabel()
      Me.ulblDonglenummer = New Infragistics.Win.Misc.UltraLabel()
      Me.UltraLabel11 = New Infragistics.Win.Misc.UltraLabel()
      Me.ulblKundennummer = New Infragistics.Win.Misc.UltraLabel()
      Me.UltraLabel12 = New Infragistics.Win.Misc.UltraLabel()
      Me.ubtnLizenzRefresh = New Infragistics.Win.Misc.UltraButton()
      Me.utbnFernwartung = New Infragistics.Win.Misc.UltraButton()
      Me.ugrpGL = New Infragistics.Win.Misc.UltraGroupBox()
      Me.ulblWebsite = New Infragistics.Win.Misc.UltraLabel()
      Me.ulblMail = New Infragistics.Win.Misc.UltraLabel()
      Me.UltraLabel7 = New Infragistics.Win.Misc.UltraLabel()
      Me.UltraLabel6 = New Infragistics.Win.Misc.UltraLabel()
      Me.UltraLabel8 = New Infragistics.Win.Misc.UltraLabel()
      Me.UltraLabel9 = New Infragistics.Win.Misc.UltraLabel()
      Me.UltraLabel10 = New Infragistics.Win.Misc.UltraLabel()
      Me.UltraLabel5 = New Infragistics.Win.Misc.UltraLabel()
      Me.UltraLabel14 = New Infragistics.Win.Misc.UltraLabel()
      Me.UltraLabel15 = New Infragistics.Win.Misc.UltraLabel()
      Me.UltraLabel16 = New Infragistics.Win.Misc.UltraLabel()
      Me.UltraLabel17 = New Infragistics.Win.Misc.UltraLabel()
      Me.lblAssembly = New Infragistics.Win.Misc.UltraLabel()
      Me.pnlBottom = New Infragistics.Win.Misc.UltraPanel()
      Me.UltraPictureBox2 = New Infragistics.Win.UltraWinEditors.UltraPictureBox()
      Me.UltraPictureBox1 = New Infragistics.Win.UltraWinEditors.UltraPictureBox()
      CType(Me.UltraGroupBox4, System.ComponentModel.ISupportInitialize).BeginInit()
      Me.UltraGroupBox4.SuspendLayout()
      CType(Me.ugrpYourData, System.ComponentModel.ISupportInitialize).BeginInit()
      Me.ugrpYourData.SuspendLayout()
      CType(Me.ugrpGL, System.ComponentModel.ISupportInitialize).BeginInit()
      Me.ugrpGL.SuspendLayout()
      Me.pnlBottom.ClientArea.SuspendLayout()
      Me.pnlBottom.SuspendLayout()
      Me.SuspendLayout()
      '
      'UltraGroupBox4
      '
      Appearance1.BackColor = System.Drawing.Color.Transparent
      Appearance1.FontData.SizeInPoints = 13.0!
      Me.UltraGroupBox4.Appearance = Appearance1
      Me.UltraGroupBox4.Controls.Add(Me.lblDBPath)
      Me.UltraGroupBox4.Controls.Add(Me.UltraLabel20)
      Me.UltraGroupBox4.Controls.Add(Me.lblProgramPath)
      Me.UltraGroupBox4.Controls.Add(Me.UltraLabel22)
      Appearance2.BackColor = System.Drawing.Color.FromArgb(CType(CType(96, Byte), Integer), CType(CType(164, Byte), Integer), CType(CType(255, Byte), Integer))
      Appearance2.BackGradientStyle = CType(14, Infragistics.Win.GradientStyle)
      Me.UltraGroupBox4.HeaderAppearance = Appearance2
      Me.UltraGroupBox4.Location = New System.Drawing.Point(380, 138)
      Me.UltraGroupBox4.Name = "UltraGroupBox4"
      Me.UltraGroupBox4.Size = New System.Drawing.Size(349, 137)
      Me.UltraGroupBox4.TabIndex = 30
      Me.UltraGroupBox4.Text = "Pfade"
      Me.UltraGroupBox4.UseAppStyling = False
      Me.UltraGroupBox4.ViewStyle = CType(2, Infragistics.Win.Misc.GroupBoxViewStyle)
      '
      'lblDBPath
      '
      Appearance3.BackColor = System.Drawing.Color.Transparent
      Appearance3.Cursor = System.Windows.Forms.Cursors.Default
      Appearance3.FontData.SizeInPoints = 11.0!
      Appearance3.ForeColor = System.Drawing.Color.Blue
      Appearance3.TextVAlignAsString = "Middle"
      Me.lblDBPath.Appearance = Appearance3
      Appearance4.Cursor = System.Windows.Forms.Cursors.Hand
      Appearance4.FontData.UnderlineAsString = "True"
      Appearance4.ForeColor = System.Drawing.Color.Blue
      Me.lblDBPath.HotTrackAppearance = Appearance4
      Me.lblDBPath.ImeMode = System.Windows.Forms.ImeMode.NoControl
      Me.lblDBPath.Location = New System.Drawing.Point(6, 107)
      Me.lblDBPath.Name = "lblDBPath"
      Me.lblDBPath.Size = New System.Drawing.Size(338, 18)
      Me.lblDBPath.TabIndex = 16
      Me.lblDBPath.UseAppStyling = False
      Me.lblDBPath.UseHotTracking = Infragistics.Win.DefaultableBoolean.[True]
      Me.lblDBPath.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
      '
      'UltraLabel20
      '
      Appearance5.BackColor = System.Drawing.Color.Transparent
      Appearance5.FontData.SizeInPoints = 10.0!
      Appearance5.TextVAlignAsString = "Middle"
      Me.UltraLabel20.Appearance = Appearance5
      Me.UltraLabel20.ImeMode = System.Windows.Forms.ImeMode.NoControl
      Me.UltraLabel20.Location = New System.Drawing.Point(6, 83)
      Me.UltraLabel20.Name = "UltraLabel20"
      Me.UltraLabel20.Size = New System.Drawing.Size(112, 18)
      Me.UltraLabel20.TabIndex = 15
      Me.UltraLabel20.Text = "Datenbankpfad:"
      Me.UltraLabel20.UseAppStyling = False
      Me.UltraLabel20.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
      '
      'lblProgramPath
      '
      Appearance6.BackColor = System.Drawing.Color.Transparent
      Appearance6.Cursor = System.Windows.Forms.Cursors.Default
      Appearance6.FontData.SizeInPoints = 11.0!
      Appearance6.ForeColor = System.Drawing.Color.Blue
      Appearance6.TextVAlignAsString = "Middle"
      Me.lblProgramPath.Appearance = Appearance6
      Appearance7.Cursor = System.Windows.Forms.Cursors.Hand
      Appearance7.FontData.UnderlineAsString = "True"
      Appearance7.ForeColor = System.Drawing.Color.Blue
      Me.lblProgramPath.HotTrackAppearance = Appearance7
      Me.lblProgramPath.ImeMode = System.Windows.Forms.ImeMode.NoControl
      Me.lblProgramPath.Location = New System.Drawing.Point(6, 59)
      Me.lblProgramPath.Name = "lblProgramPath"
      Me.lblProgramPath.Size = New System.Drawing.Size(338, 18)
      Me.lblProgramPath.TabIndex = 14
      Me.lblProgramPath.UseAppStyling = False
      Me.lblProgramPath.UseHotTracking = Infragistics.Win.DefaultableBoolean.[True]
      Me.lblProgramPath.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
      '
      'UltraLabel22
      '
      Appearance8.BackColor = System.Drawing.Color.Transparent
      Appearance8.FontData.SizeInPoints = 10.0!
      Appearance8.TextVAlignAsString = "Middle"
      Me.UltraLabel22.Appearance = Appearance8
      Me.UltraLabel22.ImeMode = System.Windows.Forms.ImeMode.NoControl
      Me.UltraLabel22.Location = New System.Drawing.Point(6, 35)
      Me.UltraLabel22.Name = "UltraLabel22"
      Me.UltraLabel22.Size = New System.Drawing.Size(112, 18)
      Me.UltraLabel22.TabIndex = 13
      Me.UltraLabel22.Text = "Programmpfad:"
      Me.UltraLabel22.UseAppStyling = False
      Me.UltraLabel22.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
      '
      'ugrpYourData
      '
      Appearance9.BackColor = System.Drawing.Color.Transparent
      Appearance9.FontData.SizeInPoints = 13.0!
      Me.ugrpYourData.Appearance = Appearance9
      Me.ugrpYourData.Controls.Add(Me.ulblSeriennummer)
      Me.ugrpYourData.Controls.Add(Me.UltraLabel13)
      Me.ugrpYourData.Controls.Add(Me.ulblDonglenummer)
      Me.ugrpYourData.Controls.Add(Me.UltraLabel11)
      Me.ugrpYourData.Controls.Add(Me.ulblKundennummer)
      Me.ugrpYourData.Controls.Add(Me.UltraLabel12)
      Appearance10.BackColor = System.Drawing.Color.FromArgb(CType(CType(96, Byte), Integer), CType(CType(164, Byte), Integer), CType(CType(255, Byte), Integer))
      Appearance10.BackGradientStyle = CType(14, Infragistics.Win.GradientStyle)
      Me.ugrpYourData.HeaderAppearance = Appearance10
      Me.ugrpYourData.Location = New System.Drawing.Point(380, 12)
      Me.ugrpYourData.Name = "ugrpYourData"
      Me.ugrpYourData.Size = New System.Drawing.Size(349, 120)
      Me.ugrpYourData.TabIndex = 29
      Me.ugrpYourData.Text = "Ihre Daten"
      Me.ugrpYourData.UseAppStyling = False
      Me.ugrpYourData.ViewStyle = CType(2, Infragistics.Win.Misc.GroupBoxViewStyle)
      '
      'ulblSeriennummer
      '
      Appearance11.BackColor = System.Drawing.Color.Transparent
      Appearance11.FontData.SizeInPoints = 11.0!
      Appearance11.TextVAlignAsString = "Middle"
      Me.ulblSeriennummer.Appearance = Appearance11
      Me.ulblSeriennummer.ImeMode = System.Windows.Forms.ImeMode.NoControl
      Me.ulblSeriennummer.Location = New System.Drawing.Point(113, 88)
      Me.ulblSeriennummer.Name = "ulblSeriennummer"
      Me.ulblSeriennummer.Size = New System.Drawing.Size(231, 18)
      Me.ulblSeriennummer.TabIndex = 18
      Me.ulblSeriennummer.UseAppStyling = False
      Me.ulblSeriennummer.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
      '
      'UltraLabel13
      '
      Appearance12.BackColor = System.Drawing.Color.Transparent
      Appearance12.FontData.SizeInPoints = 10.0!
      Appearance12.TextVAlignAsString = "Middle"
      Me.UltraLabel13.Appearance = Appearance12
      Me.UltraLabel13.ImeMode = System.Windows.Forms.ImeMode.NoControl
      Me.UltraLabel13.Location = New System.Drawing.Point(6, 90)
      Me.UltraLabel13.Name = "UltraLabel13"
      Me.UltraLabel13.Size = New System.Drawing.Size(112, 18)
      Me.UltraLabel13.TabIndex = 17
      Me.UltraLabel13.Text = "Seriennummer:"
      Me.UltraLabel13.UseAppStyling = False
      Me.UltraLabel13.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
      '
      'ulblDonglenummer
      '
      Appearance13.BackColor = System.Drawing.Color.Transparent
      Appearance13.FontData.SizeInPoints = 11.0!
      Appearance13.TextVAlignAsString = "Middle"
      Me.ulblDonglenummer.Appearance = Appearance13
      Me.ulblDonglenummer.ImeMode = System.Windows.Forms.ImeMode.NoControl
      Me.ulblDonglenummer.Location = New System.Drawing.Point(113, 63)
      Me.ulblDonglenummer.Name = "ulblDonglenummer"
      Me.ulblDonglenummer.Size = New System.Drawing.Size(231, 18)
      Me.ulblDonglenummer.TabIndex = 16
      Me.ulblDonglenummer.UseAppStyling = False
      Me.ulblDonglenummer.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
      '
      'UltraLabel11
      '
      Appearance14.BackColor = System.Drawing.Color.Transparent
      Appearance14.FontData.SizeInPoints = 10.0!
      Appearance14.TextVAlignAsString = "Middle"
      Me.UltraLabel11.Appearance = Appearance14
      Me.UltraLabel11.ImeMode = System.Windows.Forms.ImeMode.NoControl
      Me.UltraLabel11.Location = New System.Drawing.Point(6, 66)
      Me.UltraLabel11.Name = "UltraLabel11"
      Me.UltraLabel11.Size = New System.Drawing.Size(112, 18)
      Me.UltraLabel11.TabIndex = 15
      Me.UltraLabel11.Text = "Donglenummer:"
      Me.UltraLabel11.UseAppStyling = False
      Me.UltraLabel11.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
      '
      'ulblKundennummer
      '
      Appearance15.BackColor = System.Drawing.Color.Transparent
      Appearance15.FontData.SizeInPoints = 11.0!
      Appearance15.TextVAlignAsString = "Middle"
      Me.ulblKundennummer.Appearance = Appearance15
      Me.ulblKundennummer.ImeMode = System.Windows.Forms.ImeMode.NoControl
      Me.ulblKundennummer.Location = New System.Drawing.Point(113, 29)
      Me.ulblKundennummer.Name = "ulblKundennummer"
      Me.ulblKundennummer.Size = New System.Drawing.Size(231, 18)
      Me.ulblKundennummer.TabIndex = 14
      Me.ulblKundennummer.UseAppStyling = False
      Me.ulblKundennummer.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
      '
      'UltraLabel12
      '
      Appearance16.BackColor = System.Drawing.Color.Transparent
      Appearance16.FontData.SizeInPoints = 10.0!
      Appearance16.TextVAlignAsString = "Middle"
      Me.UltraLabel12.Appearance = Appearance16
      Me.UltraLabel12.ImeMode = System.Windows.Forms.ImeMode.NoControl
      Me.UltraLabel12.Location = New System.Drawing.Point(6, 29)
      Me.UltraLabel12.Name = "UltraLabel12"
      Me.UltraLabel12.Size = New System.Drawing.Size(112, 18)
      Me.UltraLabel12.TabIndex = 13
      Me.UltraLabel12.Text = "Kundennummer:"
      Me.UltraLabel12.UseAppStyling = False
      Me.UltraLabel12.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
      '
      'ubtnLizenzRefresh
      '
      Appearance17.BackColor = System.Drawing.Color.Transparent
      Appearance17.Image = CType(resources.GetObject("Appearance17.Image"), Object)
      Me.ubtnLizenzRefresh.Appearance = Appearance17
      Me.ubtnLizenzRefresh.ImageSize = New System.Drawing.Size(36, 36)
      Me.ubtnLizenzRefresh.ImeMode = System.Windows.Forms.ImeMode.NoControl
      Me.ubtnLizenzRefresh.Location = New System.Drawing.Point(380, 281)
      Me.ubtnLizenzRefresh.Name = "ubtnLizenzRefresh"
      Me.ubtnLizenzRefresh.Size = New System.Drawing.Size(349, 46)
      Me.ubtnLizenzRefresh.TabIndex = 28
      Me.ubtnLizenzRefresh.Text = "Produktaktivierung"
      Me.ubtnLizenzRefresh.UseAppStyling = False
      '
      'utbnFernwartung
      '
      Appearance18.BackColor = System.Drawing.Color.Transparent
      Appearance18.Image = CType(resources.GetObject("Appearance18.Image"), Object)
      Me.utbnFernwartung.Appearance = Appearance18
      Me.utbnFernwartung.ImageSize = New System.Drawing.Size(36, 36)
      Me.utbnFernwartung.ImeMode = System.Windows.Forms.ImeMode.NoControl
      Me.utbnFernwartung.Location = New System.Drawing.Point(380, 333)
      Me.utbnFernwartung.Name = "utbnFernwartung"
      Me.utbnFernwartung.Size = New System.Drawing.Size(349, 46)
      Me.utbnFernwartung.TabIndex = 27
      Me.utbnFernwartung.Text = "Fernwartung aufrufen"
      Me.utbnFernwartung.UseAppStyling = False
      '
      'ugrpGL
      '
      Appearance19.BackColor = System.Drawing.Color.Transparent
      Appearance19.FontData.SizeInPoints = 13.0!
      Me.ugrpGL.Appearance = Appearance19
      Me.ugrpGL.Controls.Add(Me.ulblWebsite)
      Me.ugrpGL.Controls.Add(Me.ulblMail)
      Me.ugrpGL.Controls.Add(Me.UltraLabel7)
      Me.ugrpGL.Controls.Add(Me.UltraLabel6)
      Me.ugrpGL.Controls.Add(Me.UltraLabel8)
      Me.ugrpGL.Controls.Add(Me.UltraLabel9)
      Me.ugrpGL.Controls.Add(Me.UltraLabel10)
      Me.ugrpGL.Controls.Add(Me.UltraLabel5)
      Me.ugrpGL.Controls.Add(Me.UltraLabel14)
      Me.ugrpGL.Controls.Add(Me.UltraLabel15)
      Me.ugrpGL.Controls.Add(Me.UltraLabel16)
      Me.ugrpGL.Controls.Add(Me.UltraLabel17)
      Appearance20.BackColor = System.Drawing.Color.FromArgb(CType(CType(96, Byte), Integer), CType(CType(164, Byte), Integer), CType(CType(255, Byte), Integer))
      Appearance20.BackGradientStyle = CType(14, Infragistics.Win.GradientStyle)
      Me.ugrpGL.HeaderAppearance = Appearance20
      Me.ugrpGL.Location = New System.Drawing.Point(12, 12)
      Me.ugrpGL.Name = "ugrpGL"
      Me.ugrpGL.Size = New System.Drawing.Size(349, 367)
      Me.ugrpGL.TabIndex = 26
      Me.ugrpGL.Text = "LorvaTor"
      Me.ugrpGL.UseAppStyling = False
      Me.ugrpGL.ViewStyle = CType(2, Infragistics.Win.Misc.GroupBoxViewStyle)
      '
      'ulblWebsite
      '
      Appearance21.BackColor = System.Drawing.Color.Transparent
      Appearance21.Cursor = System.Windows.Forms.Cursors.Default
      Appearance21.FontData.BoldAsString = "False"
      Appearance21.FontData.SizeInPoints = 11.0!
      Appearance21.ForeColor = System.Drawing.Color.Blue
      Appearance21.TextVAlignAsString = "Middle"
      Me.ulblWebsite.Appearance = Appearance21
      Appearance22.BackColor = System.Drawing.Color.Transparent
      Appearance22.Cursor = System.Windows.Forms.Cursors.Hand
      Appearance22.FontData.UnderlineAsString = "True"
      Appearance22.ForeColor = System.Drawing.Color.Blue
      Appearance22.TextVAlignAsString = "Middle"
      Me.ulblWebsite.HotTrackAppearance = Appearance22
      Me.ulblWebsite.ImeMode = System.Windows.Forms.ImeMode.NoControl
      Me.ulblWebsite.Location = New System.Drawing.Point(111, 322)
      Me.ulblWebsite.Name = "ulblWebsite"
      Me.ulblWebsite.Size = New System.Drawing.Size(221, 18)
      Me.ulblWebsite.TabIndex = 12
      Me.ulblWebsite.Text = "http://www.payroll-support.example"
      Me.ulblWebsite.UseAppStyling = False
      Me.ulblWebsite.UseHotTracking = Infragistics.Win.DefaultableBoolean.[True]
      Me.ulblWebsite.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
      '
      'ulblMail
      '
      Appearance23.BackColor = System.Drawing.Color.Transparent
      Appearance23.Cursor = System.Windows.Forms.Cursors.Arrow
      Appearance23.FontData.BoldAsString = "False"
      Appearance23.FontData.SizeInPoints = 11.0!
      Appearance23.ForeColor = System.Drawing.Color.Blue
      Appearance23.TextVAlignAsString = "Middle"
      Me.ulblMail.Appearance = Appearance23
      Appearance24.BackColor = System.Drawing.Color.Transparent
      Appearance24.Cursor = System.Windows.Forms.Cursors.Hand
      Appearance24.FontData.UnderlineAsString = "True"
      Appearance24.ForeColor = System.Drawing.Color.Blue
      Appearance24.TextVAlignAsString = "Middle"
      Me.ulblMail.HotTrackAppearance = Appearance24
      Me.ulblMail.ImeMode = System.Windows.Forms.ImeMode.NoControl
      Me.ulblMail.Location = New System.Drawing.Point(111, 298)
      Me.ulblMail.Name = "ulblMail"
      Me.ulblMail.Size = New System.Drawing.Size(221, 18)
      Me.ulblMail.TabIndex = 11
      Me.ulblMail.Text = "info@payroll-support.example"
      Me.ulblMail.UseAppStyling = False
      Me.ulblMail.UseHotTracking = Infragistics.Win.DefaultableBoolean.[True]
      Me.ulblMail.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
      '
      'UltraLabel7
      '
      Appearance25.BackColor = System.Drawing.Color.Transparent
      Appearance25.FontData.SizeInPoints = 10.0!
      Appearance25.TextVAlignAsString = "Middle"
      Me.UltraLabel7.Appearance = Appearance25
      Me.UltraLabel7.ImeMode = System.Windows.Forms.ImeMode.NoControl
      Me.UltraLabel7.Location = New System.Drawing.Point(6, 324)
      Me.UltraLabel7.Name = "UltraLabel7"
      Me.UltraLabel7.Size = New System.Drawing.Size(104, 18)
      Me.UltraLabel7.TabIndex = 10
      Me.UltraLabel7.Text = "Website:"
      Me.UltraLabel7.UseAppStyling = False
      Me.UltraLabel7.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
      '
      'UltraLabel6
      '
      Appearance26.BackColor = System.Drawing.Color.Transparent
      Appearance26.FontData.BoldAsString = "False"
      Appearance26.FontData.SizeInPoints = 11.0!
      Appearance26.TextVAlignAsString = "Middle"
      Me.UltraLabel6.Appearance = Appearance26
      Me.UltraLabel6.ImeMode = System.Windows.Forms.ImeMode.NoControl
      Me.UltraLabel6.Location = New System.Drawing.Point(111, 77)
      Me.UltraLabel6.Name = "UltraLabel6"
      Me.UltraLabel6.Size = New System.Drawing.Size(221, 102)
      Me.UltraLabel6.TabIndex = 9
      Me.UltraLabel6.Text = "Beispiel GmbH" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Musterstraße 1" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "D-12345 Musterstadt" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Standort 54321 Beispielstadt" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Hauptstr. 10"
      Me.UltraLabel6.UseAppStyling = False
      Me.UltraLabel6.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
      '
      'UltraLabel8
      '
      Appearance27.BackColor = System.Drawing.Color.Transparent
      Appearance27.FontData.BoldAsString = "False"
      Appearance27.FontData.SizeInPoints = 11.0!
      Appearance27.TextVAlignAsString = "Middle"
      Me.UltraLabel8.Appearance = Appearance27
      Me.UltraLabel8.ImeMode = System.Windows.Forms.ImeMode.NoControl
      Me.UltraLabel8.Location = New System.Drawing.Point(111, 274)
      Me.UltraLabel8.Name = "UltraLabel8"
      Me.UltraLabel8.Size = New System.Drawing.Size(221, 18)
      Me.UltraLabel8.TabIndex = 7
      Me.UltraLabel8.Text = "+49 (1234) 56 78 90 - 99"
      Me.UltraLabel8.UseAppStyling = False
      Me.UltraLabel8.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
      '
      'UltraLabel9
      '
      Appearance28.BackColor = System.Drawing.Color.Transparent
      Appearance28.FontData.BoldAsString = "False"
      Appearance28.FontData.SizeInPoints = 11.0!
      Appearance28.TextVAlignAsString = "Top"
      Me.UltraLabel9.Appearance = Appearance28
      Me.UltraLabel9.ImeMode = System.Windows.Forms.ImeMode.NoControl
      Me.UltraLabel9.Location = New System.Drawing.Point(111, 191)
      Me.UltraLabel9.Name = "UltraLabel9"
      Me.UltraLabel9.Size = New System.Drawing.Size(221, 72)
      Me.UltraLabel9.TabIndex = 6
      Me.UltraLabel9.Text = "+49 (1234) 56 78 90 - 0"
      Me.UltraLabel9.UseAppStyling = False
      Me.UltraLabel9.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
      '
      'UltraLabel10
      '
      Appearance29.BackColor = System.Drawing.Color.Transparent
      Appearance29.FontData.BoldAsString = "False"
      Appearance29.FontData.SizeInPoints = 11.0!
      Appearance29.TextVAlignAsString = "Middle"
      Me.UltraLabel10.Appearance = Appearance29
      Me.UltraLabel10.ImeMode = System.Windows.Forms.ImeMode.NoControl
      Me.UltraLabel10.Location = New System.Drawing.Point(111, 29)
      Me.UltraLabel10.Name = "UltraLabel10"
      Me.UltraLabel10.Size = New System.Drawing.Size(221, 37)
      Me.UltraLabel10.TabIndex = 5
      Me.UltraLabel10.Text = "Mo. - Fr." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "9:00 Uhr - 17:00 Uhr"
      Me.UltraLabel10.UseAppStyling = False
      Me.UltraLabel10.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
      '
      'UltraLabel5
      '
      Appearance30.BackColor = System.Drawing.Color.Transparent
      Appearance30.FontData.SizeInPoints = 10.0!
      Appearance30.TextVAlignAsString = "Middle"
      Me.UltraLabel5.Appearance = Appearance30
      Me.UltraLabel5.ImeMode = System.Windows.Forms.ImeMode.NoControl
      Me.UltraLabel5.Location = New System.Drawing.Point(6, 83)
      Me.UltraLabel5.Name = "UltraLabel5"
      Me.UltraLabel5.Size = New System.Drawing.Size(104, 18)
      Me.UltraLabel5.TabIndex = 4
      Me.UltraLabel5.Text = "Anschrift:"
      Me.UltraLabel5.UseAppStyling = False
      Me.UltraLabel5.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
      '
      'UltraLabel14
      '
      Appearance31.BackColor = System.Drawing.Color.Transparent
      Appearance31.FontData.SizeInPoints = 10.0!
      Appearance31.TextVAlignAsString = "Middle"
      Me.UltraLabel14.Appearance = Appearance31
      Me.UltraLabel14.ImeMode = System.Windows.Forms.ImeMode.NoControl
      Me.UltraLabel14.Location = New System.Drawing.Point(6, 300)
      Me.UltraLabel14.Name = "UltraLabel14"
      Me.UltraLabel14.Size = New System.Drawing.Size(104, 18)
      Me.UltraLabel14.TabIndex = 3
      Me.UltraLabel14.Text = "E-Mail:"
      Me.UltraLabel14.UseAppStyling = False
      Me.UltraLabel14.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
      '
      'UltraLabel15
      '
      Appearance32.BackColor = System.Drawing.Color.Transparent
      Appearance32.FontData.SizeInPoints = 10.0!
      Appearance32.TextVAlignAsString = "Middle"
      Me.UltraLabel15.Appearance = Appearance32
      Me.UltraLabel15.ImeMode = System.Windows.Forms.ImeMode.NoControl
      Me.UltraLabel15.Location = New System.Drawing.Point(6, 276)
      Me.UltraLabel15.Name = "UltraLabel15"
      Me.UltraLabel15.Size = New System.Drawing.Size(104, 18)
      Me.UltraLabel15.TabIndex = 2
      Me.UltraLabel15.Text = "Telefax:"
      Me.UltraLabel15.UseAppStyling = False
      Me.UltraLabel15.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
      '
      'UltraLabel16
      '
      Appearance33.BackColor = System.Drawing.Color.Transparent
      Appearance33.FontData.SizeInPoints = 10.0!
      Appearance33.TextVAlignAsString = "Middle"
      Me.UltraLabel16.Appearance = Appearance33
      Me.UltraLabel16.ImeMode = System.Windows.Forms.ImeMode.NoControl
      Me.UltraLabel16.Location = New System.Drawing.Point(6, 191)
      Me.UltraLabel16.Name = "UltraLabel16"
      Me.UltraLabel16.Size = New System.Drawing.Size(104, 18)
      Me.UltraLabel16.TabIndex = 1
      Me.UltraLabel16.Text = "Telefon:"
      Me.UltraLabel16.UseAppStyling = False
      Me.UltraLabel16.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
      '
      'UltraLabel17
      '
      Appearance34.BackColor = System.Drawing.Color.Transparent
      Appearance34.FontData.SizeInPoints = 10.0!
      Appearance34.TextVAlignAsString = "Middle"
      Me.UltraLabel17.Appearance = Appearance34
      Me.UltraLabel17.ImeMode = System.Windows.Forms.ImeMode.NoControl
      Me.UltraLabel17.Location = New System.Drawing.Point(6, 29)
      Me.UltraLabel17.Name = "UltraLabel17"
      Me.UltraLabel17.Size = New System.Drawing.Size(104, 18)
      Me.UltraLabel17.TabIndex = 0
      Me.UltraLabel17.Text = "Öffnungszeiten:"
      Me.UltraLabel17.UseAppStyling = False
      Me.UltraLabel17.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
      '
      'lblAssembly
      '
      Appearance35.BackColor = System.Drawing.Color.Transparent
      Appearance35.FontData.SizeInPoints = 14.0!
      Appearance35.ForeColor = System.Drawing.Color.White
      Me.lblAssembly.Appearance = Appearance35
      Me.lblAssembly.AutoSize = True
      Me.lblAssembly.ImeMode = System.Windows.Forms.ImeMode.NoControl
      Me.lblAssembly.Location = New System.Drawing.Point(12, 14)
      Me.lblAssembly.Name = "lblAssembly"
      Me.lblAssembly.Size = New System.Drawing.Size(39, 24)
      Me.lblAssembly.TabIndex = 31
      Me.lblAssembly.Text = "Info"
      Me.lblAssembly.UseAppStyling = False
      '
      'pnlBottom
      '
      Appearance36.BackColor = System.Drawing.Color.Gray
      Appearance36.BackColor2 = System.Drawing.Color.Black
      Appearance36.BackGradientStyle = CType(11, Infragistics.Win.GradientStyle)
      Me.pnlBottom.Appearance = Appearance36
      '
      'pnlBottom.ClientArea
      '
      Me.pnlBottom.ClientArea.Controls.Add(Me.UltraPictureBox2)
      Me.pnlBottom.ClientArea.Controls.Add(Me.lblAssembly)
      Me.pnlBottom.ClientArea.Controls.Add(Me.UltraPictureBox1)
      Me.pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
      Me.pnlBottom.Location = New System.Drawing.Point(0, 387)
      Me.pnlBottom.Name = "pnlBottom"
      Me.pnlBottom.Size = New System.Drawing.Size(742, 55)
      Me.pnlBottom.TabIndex = 32
      Me.pnlBottom.UseAppStyling = False
      '
      'UltraPictureBox2
      '
      Me.UltraPictureBox2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Appearance37.BackColor = System.Drawing.Color.Transparent
      Me.UltraPictureBox2.Appearance = Appearance37
      Me.UltraPictureBox2.BackColor = System.Drawing.Color.Transparent
      Me.UltraPictureBox2.BorderShadowColor = System.Drawing.Color.Empty
      Me.UltraPictureBox2.Image = CType(resources.GetObject("UltraPictureBox2.Image"), Object)
      Me.UltraPictureBox2.Location = New System.Drawing.Point(547, 9)
      Me.UltraPictureBox2.Name = "UltraPictureBox2"
      Me.UltraPictureBox2.Size = New System.Drawing.Size(126, 37)
      Me.UltraPictureBox2.TabIndex = 4
      Me.UltraPictureBox2.UseAppStyling = False
      '
      'UltraPictureBox1
      '
      Me.UltraPictureBox1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Appearance38.BackColor = System.Drawing.Color.Transparent
      Me.UltraPictureBox1.Appearance = Appearance38
      Me.UltraPictureBox1.BackColor = System.Drawing.Color.Transparent
      Me.UltraPictureBox1.BorderShadowColor = System.Drawing.Color.Empty
      Me.UltraPictureBox1.Image = CType(resources.GetObject("UltraPictureBox1.Image"), Object)
      Me.UltraPictureBox1.Location = New System.Drawing.Point(680, 3)
      Me.UltraPictureBox1.Name = "UltraPictureBox1"
      Me.UltraPictureBox1.Size = New System.Drawing.Size(48, 48)
      Me.UltraPictureBox1.TabIndex = 3
      Me.UltraPictureBox1.UseAppStyling = False
      '
      'FInfoDialog
      '
      Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
      Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
      Me.ClientSize = New System.Drawing.Size(742, 442)
      Me.Controls.Add(Me.pnlBottom)
      Me.Controls.Add(Me.UltraGroupBox4)
      Me.Controls.Add(Me.ugrpYourData)
      Me.Controls.Add(Me.ubtnLizenzRefresh)
      Me.Controls.Add(Me.utbnFernwartung)
      Me.Controls.Add(Me.ugrpGL)
      Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
      Me.MaximizeBox = False
      Me.MaximumSize = New System.Drawing.Size(758, 481)
      Me.MinimizeBox = False
      Me.MinimumSize = New System.Drawing.Size(758, 481)
      Me.Name = "FInfoDialog"
      Me.ShowIcon = False
      CType(Me.UltraGroupBox4, System.ComponentModel.ISupportInitialize).EndInit()
      Me.UltraGroupBox4.ResumeLayout(False)
      CType(Me.ugrpYourData, System.ComponentModel.ISupportInitialize).EndInit()
      Me.ugrpYourData.ResumeLayout(False)
      CType(Me.ugrpGL, System.ComponentModel.ISupportInitialize).EndInit()
      Me.ugrpGL.ResumeLayout(False)
      Me.pnlBottom.ClientArea.ResumeLayout(False)
      Me.pnlBottom.ClientArea.PerformLayout()
      Me.pnlBottom.ResumeLayout(False)
      Me.ResumeLayout(False)

   End Sub
    Friend WithEvents UltraGroupBox4 As Infragistics.Win.Misc.UltraGroupBox
    Friend WithEvents lblDBPath As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents UltraLabel20 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents lblProgramPath As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents UltraLabel22 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents ugrpYourData As Infragistics.Win.Misc.UltraGroupBox
    Friend WithEvents ulblSeriennummer As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents UltraLabel13 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents ulblDonglenummer As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents UltraLabel11 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents ulblKundennummer As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents UltraLabel12 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents ubtnLizenzRefresh As Infragistics.Win.Misc.UltraButton
    Friend WithEvents utbnFernwartung As Infragistics.Win.Misc.UltraButton
    Friend WithEvents ugrpGL As Infragistics.Win.Misc.UltraGroupBox
    Friend WithEvents ulblWebsite As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents ulblMail As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents UltraLabel7 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents UltraLabel6 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents UltraLabel8 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents UltraLabel9 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents UltraLabel10 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents UltraLabel5 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents UltraLabel14 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents UltraLabel15 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents UltraLabel16 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents UltraLabel17 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents lblAssembly As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents pnlBottom As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents UltraPictureBox2 As Infragistics.Win.UltraWinEditors.UltraPictureBox
    Friend WithEvents UltraPictureBox1 As Infragistics.Win.UltraWinEditors.UltraPictureBox
End Class
