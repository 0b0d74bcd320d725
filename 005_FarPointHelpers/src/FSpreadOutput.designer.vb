<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FSpreadOutput
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FSpreadOutput))
        Me.cboEndColumn = New System.Windows.Forms.ComboBox()
        Me.Label6 = New Infragistics.Win.Misc.UltraLabel()
        Me.cboStartColumn = New System.Windows.Forms.ComboBox()
        Me.Label5 = New Infragistics.Win.Misc.UltraLabel()
        Me.btnExcelExport = New System.Windows.Forms.Button()
        Me.txtName = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.chkOnlyData = New System.Windows.Forms.CheckBox()
        Me.lblFolder = New Infragistics.Win.Misc.UltraLabel()
        Me.Label10 = New Infragistics.Win.Misc.UltraLabel()
        Me.Label8 = New Infragistics.Win.Misc.UltraLabel()
        Me.cboOrientation = New System.Windows.Forms.ComboBox()
        Me.btnExcelExportLocation = New System.Windows.Forms.Button()
        Me.Label1 = New Infragistics.Win.Misc.UltraLabel()
        Me.lblSpread = New Infragistics.Win.Misc.UltraLabel()
        Me.btnDrucken = New System.Windows.Forms.Button()
        Me.chkSmartprint = New System.Windows.Forms.CheckBox()
        Me.cboZiel = New System.Windows.Forms.ComboBox()
        Me.Label3 = New Infragistics.Win.Misc.UltraLabel()
        Me.FolderBrowserDialog = New System.Windows.Forms.FolderBrowserDialog()
        Me.tabSpreadOutput = New System.Windows.Forms.TabControl()
        Me.tapAusdruck = New System.Windows.Forms.TabPage()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.numFuß = New System.Windows.Forms.NumericUpDown()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.numKopf = New System.Windows.Forms.NumericUpDown()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.numUnten = New System.Windows.Forms.NumericUpDown()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.numRechts = New System.Windows.Forms.NumericUpDown()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.numOben = New System.Windows.Forms.NumericUpDown()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.numLinks = New System.Windows.Forms.NumericUpDown()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.chkInFarbeDrucken = New System.Windows.Forms.CheckBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.nudZoom = New System.Windows.Forms.NumericUpDown()
        Me.Label7 = New Infragistics.Win.Misc.UltraLabel()
        Me.Label2 = New Infragistics.Win.Misc.UltraLabel()
        Me.tapExport = New System.Windows.Forms.TabPage()
        Me.Label9 = New Infragistics.Win.Misc.UltraLabel()
        Me.Label4 = New Infragistics.Win.Misc.UltraLabel()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.txtName, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabSpreadOutput.SuspendLayout()
        Me.tapAusdruck.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.numFuß, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numKopf, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numUnten, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numRechts, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numOben, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numLinks, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        CType(Me.nudZoom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tapExport.SuspendLayout()
        Me.SuspendLayout()
        '
        'cboEndColumn
        '
        Me.cboEndColumn.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboEndColumn.FormattingEnabled = True
        Me.cboEndColumn.Items.AddRange(New Object() {"Typ", "Monat", "Korrektur", "Betr. Stätte", "Kst Stelle", "Personal Nr", "Name", "Kürzel", "Gruppe", "Std", "Gesamt", "Steuer", "RV / AV", "KV / PV", "Umlage", "SV", "K-Steuern", "P-Steuern", "Kammerb", "Zuschläge", "Netto", "Vorschuß", "Auszahlung", "SV", "P-Steuern", "Gesamt", "Kost /Std", "1 € kostet"})
        Me.cboEndColumn.Location = New System.Drawing.Point(98, 54)
        Me.cboEndColumn.Margin = New System.Windows.Forms.Padding(4)
        Me.cboEndColumn.Name = "cboEndColumn"
        Me.cboEndColumn.Size = New System.Drawing.Size(149, 21)
        Me.cboEndColumn.TabIndex = 15
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(8, 58)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(55, 14)
        Me.Label6.TabIndex = 14
        Me.Label6.Text = "Endspalte"
        '
        'cboStartColumn
        '
        Me.cboStartColumn.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboStartColumn.FormattingEnabled = True
        Me.cboStartColumn.Items.AddRange(New Object() {"Typ", "Monat", "Korrektur", "Betr. Stätte", "Kst Stelle", "Personal Nr", "Name", "Kürzel", "Gruppe", "Std", "Gesamt", "Steuer", "RV / AV", "KV / PV", "Umlage", "SV", "K-Steuern", "P-Steuern", "Kammerb", "Zuschläge", "Netto", "Vorschuß", "Auszahlung", "SV", "P-Steuern", "Gesamt", "Kost /Std", "1 € kostet"})
        Me.cboStartColumn.Location = New System.Drawing.Point(98, 20)
        Me.cboStartColumn.Margin = New System.Windows.Forms.Padding(4)
        Me.cboStartColumn.Name = "cboStartColumn"
        Me.cboStartColumn.Size = New System.Drawing.Size(149, 21)
        Me.cboStartColumn.TabIndex = 13
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(8, 24)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(58, 14)
        Me.Label5.TabIndex = 12
        Me.Label5.Text = "Startspalte"
        '
        'btnExcelExport
        '
        Me.btnExcelExport.Image = CType(resources.GetObject("btnExcelExport.Image"), System.Drawing.Image)
        Me.btnExcelExport.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnExcelExport.Location = New System.Drawing.Point(396, 238)
        Me.btnExcelExport.Margin = New System.Windows.Forms.Padding(4)
        Me.btnExcelExport.Name = "btnExcelExport"
        Me.btnExcelExport.Size = New System.Drawing.Size(110, 31)
        Me.btnExcelExport.TabIndex = 4
        Me.btnExcelExport.Text = "Export"
        Me.btnExcelExport.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnExcelExport.UseVisualStyleBackColor = True
        '
        'txtName
        '
        Me.txtName.Location = New System.Drawing.Point(88, 89)
        Me.txtName.Margin = New System.Windows.Forms.Padding(4)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(374, 21)
        Me.txtName.TabIndex = 3
        '
        'chkOnlyData
        '
        Me.chkOnlyData.AutoSize = True
        Me.chkOnlyData.Location = New System.Drawing.Point(11, 219)
        Me.chkOnlyData.Margin = New System.Windows.Forms.Padding(4)
        Me.chkOnlyData.Name = "chkOnlyData"
        Me.chkOnlyData.Size = New System.Drawing.Size(121, 17)
        Me.chkOnlyData.TabIndex = 16
        Me.chkOnlyData.Text = "nur Zeilen mit Daten"
        Me.chkOnlyData.UseVisualStyleBackColor = True
        Me.chkOnlyData.Visible = False
        '
        'lblFolder
        '
        Me.lblFolder.Location = New System.Drawing.Point(88, 22)
        Me.lblFolder.Margin = New System.Windows.Forms.Padding(4)
        Me.lblFolder.Name = "lblFolder"
        Me.lblFolder.Size = New System.Drawing.Size(258, 62)
        Me.lblFolder.TabIndex = 0
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(4, 36)
        Me.Label10.Margin = New System.Windows.Forms.Padding(4)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(64, 14)
        Me.Label10.TabIndex = 18
        Me.Label10.Text = "Ausrichtung"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(8, 92)
        Me.Label8.Margin = New System.Windows.Forms.Padding(4)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(59, 14)
        Me.Label8.TabIndex = 2
        Me.Label8.Text = "Dateiname"
        '
        'cboOrientation
        '
        Me.cboOrientation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboOrientation.FormattingEnabled = True
        Me.cboOrientation.Items.AddRange(New Object() {"Automatisch", "Hochformat", "Querformat"})
        Me.cboOrientation.Location = New System.Drawing.Point(94, 32)
        Me.cboOrientation.Margin = New System.Windows.Forms.Padding(4)
        Me.cboOrientation.Name = "cboOrientation"
        Me.cboOrientation.Size = New System.Drawing.Size(150, 21)
        Me.cboOrientation.TabIndex = 17
        '
        'btnExcelExportLocation
        '
        Me.btnExcelExportLocation.Location = New System.Drawing.Point(396, 15)
        Me.btnExcelExportLocation.Margin = New System.Windows.Forms.Padding(4)
        Me.btnExcelExportLocation.Name = "btnExcelExportLocation"
        Me.btnExcelExportLocation.Size = New System.Drawing.Size(110, 31)
        Me.btnExcelExportLocation.TabIndex = 1
        Me.btnExcelExportLocation.Text = "Ändern..."
        Me.btnExcelExportLocation.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(8, 22)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(63, 14)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Verzeichnis"
        '
        'lblSpread
        '
        Me.lblSpread.AutoSize = True
        Me.lblSpread.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSpread.Location = New System.Drawing.Point(11, 11)
        Me.lblSpread.Margin = New System.Windows.Forms.Padding(4)
        Me.lblSpread.Name = "lblSpread"
        Me.lblSpread.Size = New System.Drawing.Size(65, 21)
        Me.lblSpread.TabIndex = 10
        Me.lblSpread.Text = "Tabelle:"
        '
        'btnDrucken
        '
        Me.btnDrucken.Image = CType(resources.GetObject("btnDrucken.Image"), System.Drawing.Image)
        Me.btnDrucken.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnDrucken.Location = New System.Drawing.Point(396, 238)
        Me.btnDrucken.Margin = New System.Windows.Forms.Padding(4)
        Me.btnDrucken.Name = "btnDrucken"
        Me.btnDrucken.Size = New System.Drawing.Size(110, 31)
        Me.btnDrucken.TabIndex = 0
        Me.btnDrucken.Text = "Drucken"
        Me.btnDrucken.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnDrucken.UseVisualStyleBackColor = True
        '
        'chkSmartprint
        '
        Me.chkSmartprint.AutoSize = True
        Me.chkSmartprint.Checked = True
        Me.chkSmartprint.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSmartprint.Location = New System.Drawing.Point(11, 90)
        Me.chkSmartprint.Margin = New System.Windows.Forms.Padding(4)
        Me.chkSmartprint.Name = "chkSmartprint"
        Me.chkSmartprint.Size = New System.Drawing.Size(73, 17)
        Me.chkSmartprint.TabIndex = 6
        Me.chkSmartprint.Text = "Smartprint"
        Me.ToolTip.SetToolTip(Me.chkSmartprint, resources.GetString("chkSmartprint.ToolTip"))
        Me.chkSmartprint.UseVisualStyleBackColor = True
        '
        'cboZiel
        '
        Me.cboZiel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboZiel.FormattingEnabled = True
        Me.cboZiel.Items.AddRange(New Object() {"Vorschau", "Drucker"})
        Me.cboZiel.Location = New System.Drawing.Point(96, 185)
        Me.cboZiel.Margin = New System.Windows.Forms.Padding(4)
        Me.cboZiel.Name = "cboZiel"
        Me.cboZiel.Size = New System.Drawing.Size(150, 21)
        Me.cboZiel.TabIndex = 11
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(8, 189)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(23, 14)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "Ziel"
        '
        'FolderBrowserDialog
        '
        '
        'tabSpreadOutput
        '
        Me.tabSpreadOutput.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabSpreadOutput.Controls.Add(Me.tapAusdruck)
        Me.tabSpreadOutput.Controls.Add(Me.tapExport)
        Me.tabSpreadOutput.Location = New System.Drawing.Point(15, 40)
        Me.tabSpreadOutput.Margin = New System.Windows.Forms.Padding(4)
        Me.tabSpreadOutput.Name = "tabSpreadOutput"
        Me.tabSpreadOutput.SelectedIndex = 0
        Me.tabSpreadOutput.Size = New System.Drawing.Size(524, 306)
        Me.tabSpreadOutput.TabIndex = 15
        '
        'tapAusdruck
        '
        Me.tapAusdruck.Controls.Add(Me.GroupBox1)
        Me.tapAusdruck.Controls.Add(Me.chkInFarbeDrucken)
        Me.tapAusdruck.Controls.Add(Me.btnDrucken)
        Me.tapAusdruck.Controls.Add(Me.Panel1)
        Me.tapAusdruck.Controls.Add(Me.Label3)
        Me.tapAusdruck.Controls.Add(Me.chkOnlyData)
        Me.tapAusdruck.Controls.Add(Me.chkSmartprint)
        Me.tapAusdruck.Controls.Add(Me.cboEndColumn)
        Me.tapAusdruck.Controls.Add(Me.Label6)
        Me.tapAusdruck.Controls.Add(Me.cboZiel)
        Me.tapAusdruck.Controls.Add(Me.cboStartColumn)
        Me.tapAusdruck.Controls.Add(Me.Label5)
        Me.tapAusdruck.Location = New System.Drawing.Point(4, 22)
        Me.tapAusdruck.Margin = New System.Windows.Forms.Padding(4)
        Me.tapAusdruck.Name = "tapAusdruck"
        Me.tapAusdruck.Padding = New System.Windows.Forms.Padding(4)
        Me.tapAusdruck.Size = New System.Drawing.Size(516, 280)
        Me.tapAusdruck.TabIndex = 0
        Me.tapAusdruck.Text = "Ausdruck"
        Me.tapAusdruck.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label21)
        Me.GroupBox1.Controls.Add(Me.numFuß)
        Me.GroupBox1.Controls.Add(Me.Label22)
        Me.GroupBox1.Controls.Add(Me.Label19)
        Me.GroupBox1.Controls.Add(Me.numKopf)
        Me.GroupBox1.Controls.Add(Me.Label20)
        Me.GroupBox1.Controls.Add(Me.Label17)
        Me.GroupBox1.Controls.Add(Me.numUnten)
        Me.GroupBox1.Controls.Add(Me.Label18)
        Me.GroupBox1.Controls.Add(Me.Label15)
        Me.GroupBox1.Controls.Add(Me.numRechts)
        Me.GroupBox1.Controls.Add(Me.Label16)
        Me.GroupBox1.Controls.Add(Me.Label13)
        Me.GroupBox1.Controls.Add(Me.numOben)
        Me.GroupBox1.Controls.Add(Me.Label14)
        Me.GroupBox1.Controls.Add(Me.Label12)
        Me.GroupBox1.Controls.Add(Me.numLinks)
        Me.GroupBox1.Controls.Add(Me.Label11)
        Me.GroupBox1.Location = New System.Drawing.Point(324, 18)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(182, 188)
        Me.GroupBox1.TabIndex = 25
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Ränder / Kopf- und Fußbereich"
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(114, 160)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(23, 13)
        Me.Label21.TabIndex = 38
        Me.Label21.Text = "mm"
        '
        'numFuß
        '
        Me.numFuß.Location = New System.Drawing.Point(57, 158)
        Me.numFuß.Maximum = New Decimal(New Integer() {400, 0, 0, 0})
        Me.numFuß.Name = "numFuß"
        Me.numFuß.Size = New System.Drawing.Size(51, 20)
        Me.numFuß.TabIndex = 37
        Me.numFuß.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.numFuß.Value = New Decimal(New Integer() {10, 0, 0, 0})
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(11, 160)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(25, 13)
        Me.Label22.TabIndex = 36
        Me.Label22.Text = "Fuß"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(114, 134)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(23, 13)
        Me.Label19.TabIndex = 35
        Me.Label19.Text = "mm"
        '
        'numKopf
        '
        Me.numKopf.Location = New System.Drawing.Point(57, 132)
        Me.numKopf.Maximum = New Decimal(New Integer() {400, 0, 0, 0})
        Me.numKopf.Name = "numKopf"
        Me.numKopf.Size = New System.Drawing.Size(51, 20)
        Me.numKopf.TabIndex = 34
        Me.numKopf.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.numKopf.Value = New Decimal(New Integer() {30, 0, 0, 0})
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(11, 134)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(29, 13)
        Me.Label20.TabIndex = 33
        Me.Label20.Text = "Kopf"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(114, 108)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(23, 13)
        Me.Label17.TabIndex = 32
        Me.Label17.Text = "mm"
        '
        'numUnten
        '
        Me.numUnten.Location = New System.Drawing.Point(57, 106)
        Me.numUnten.Maximum = New Decimal(New Integer() {400, 0, 0, 0})
        Me.numUnten.Name = "numUnten"
        Me.numUnten.Size = New System.Drawing.Size(51, 20)
        Me.numUnten.TabIndex = 31
        Me.numUnten.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.numUnten.Value = New Decimal(New Integer() {10, 0, 0, 0})
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(11, 108)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(36, 13)
        Me.Label18.TabIndex = 30
        Me.Label18.Text = "Unten"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(114, 82)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(23, 13)
        Me.Label15.TabIndex = 29
        Me.Label15.Text = "mm"
        '
        'numRechts
        '
        Me.numRechts.Location = New System.Drawing.Point(57, 80)
        Me.numRechts.Maximum = New Decimal(New Integer() {400, 0, 0, 0})
        Me.numRechts.Name = "numRechts"
        Me.numRechts.Size = New System.Drawing.Size(51, 20)
        Me.numRechts.TabIndex = 28
        Me.numRechts.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.numRechts.Value = New Decimal(New Integer() {10, 0, 0, 0})
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(11, 82)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(41, 13)
        Me.Label16.TabIndex = 27
        Me.Label16.Text = "Rechts"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(114, 56)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(23, 13)
        Me.Label13.TabIndex = 26
        Me.Label13.Text = "mm"
        '
        'numOben
        '
        Me.numOben.Location = New System.Drawing.Point(57, 54)
        Me.numOben.Maximum = New Decimal(New Integer() {400, 0, 0, 0})
        Me.numOben.Name = "numOben"
        Me.numOben.Size = New System.Drawing.Size(51, 20)
        Me.numOben.TabIndex = 25
        Me.numOben.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.numOben.Value = New Decimal(New Integer() {10, 0, 0, 0})
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(11, 56)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(33, 13)
        Me.Label14.TabIndex = 24
        Me.Label14.Text = "Oben"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(114, 30)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(23, 13)
        Me.Label12.TabIndex = 23
        Me.Label12.Text = "mm"
        '
        'numLinks
        '
        Me.numLinks.Location = New System.Drawing.Point(57, 28)
        Me.numLinks.Maximum = New Decimal(New Integer() {400, 0, 0, 0})
        Me.numLinks.Name = "numLinks"
        Me.numLinks.Size = New System.Drawing.Size(51, 20)
        Me.numLinks.TabIndex = 22
        Me.numLinks.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.numLinks.Value = New Decimal(New Integer() {20, 0, 0, 0})
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(11, 30)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(32, 13)
        Me.Label11.TabIndex = 21
        Me.Label11.Text = "Links"
        '
        'chkInFarbeDrucken
        '
        Me.chkInFarbeDrucken.AutoSize = True
        Me.chkInFarbeDrucken.Location = New System.Drawing.Point(11, 248)
        Me.chkInFarbeDrucken.Margin = New System.Windows.Forms.Padding(4)
        Me.chkInFarbeDrucken.Name = "chkInFarbeDrucken"
        Me.chkInFarbeDrucken.Size = New System.Drawing.Size(106, 17)
        Me.chkInFarbeDrucken.TabIndex = 23
        Me.chkInFarbeDrucken.Text = "in Farbe drucken"
        Me.chkInFarbeDrucken.UseVisualStyleBackColor = True
        Me.chkInFarbeDrucken.Visible = False
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.nudZoom)
        Me.Panel1.Controls.Add(Me.Label10)
        Me.Panel1.Controls.Add(Me.Label7)
        Me.Panel1.Controls.Add(Me.cboOrientation)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Enabled = False
        Me.Panel1.Location = New System.Drawing.Point(4, 119)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(4)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(254, 66)
        Me.Panel1.TabIndex = 22
        '
        'nudZoom
        '
        Me.nudZoom.Location = New System.Drawing.Point(94, 0)
        Me.nudZoom.Margin = New System.Windows.Forms.Padding(4)
        Me.nudZoom.Maximum = New Decimal(New Integer() {400, 0, 0, 0})
        Me.nudZoom.Minimum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.nudZoom.Name = "nudZoom"
        Me.nudZoom.Size = New System.Drawing.Size(64, 20)
        Me.nudZoom.TabIndex = 20
        Me.nudZoom.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.nudZoom.Value = New Decimal(New Integer() {100, 0, 0, 0})
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(165, 2)
        Me.Label7.Margin = New System.Windows.Forms.Padding(4)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(43, 14)
        Me.Label7.TabIndex = 21
        Me.Label7.Text = "Prozent"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(4, 2)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(33, 14)
        Me.Label2.TabIndex = 19
        Me.Label2.Text = "Zoom"
        '
        'tapExport
        '
        Me.tapExport.Controls.Add(Me.Label9)
        Me.tapExport.Controls.Add(Me.Label4)
        Me.tapExport.Controls.Add(Me.Label1)
        Me.tapExport.Controls.Add(Me.btnExcelExport)
        Me.tapExport.Controls.Add(Me.lblFolder)
        Me.tapExport.Controls.Add(Me.txtName)
        Me.tapExport.Controls.Add(Me.btnExcelExportLocation)
        Me.tapExport.Controls.Add(Me.Label8)
        Me.tapExport.Location = New System.Drawing.Point(4, 22)
        Me.tapExport.Margin = New System.Windows.Forms.Padding(4)
        Me.tapExport.Name = "tapExport"
        Me.tapExport.Padding = New System.Windows.Forms.Padding(4)
        Me.tapExport.Size = New System.Drawing.Size(516, 280)
        Me.tapExport.TabIndex = 1
        Me.tapExport.Text = "Export"
        Me.tapExport.UseVisualStyleBackColor = True
        '
        'Label9
        '
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(8, 155)
        Me.Label9.Margin = New System.Windows.Forms.Padding(4)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(499, 79)
        Me.Label9.TabIndex = 7
        Me.Label9.Text = "Achtung: Bei einem Export Tabelle werden alle Zeilen (auch die ausgefilterten Ze" &
    "ilen) exportiert."
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(469, 92)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(29, 14)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = ".XLS"
        '
        'ToolTip
        '
        Me.ToolTip.IsBalloon = True
        '
        'FSpreadOutput
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(552, 359)
        Me.Controls.Add(Me.tabSpreadOutput)
        Me.Controls.Add(Me.lblSpread)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FSpreadOutput"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Tabellenausgabe"
        CType(Me.txtName, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabSpreadOutput.ResumeLayout(False)
        Me.tapAusdruck.ResumeLayout(False)
        Me.tapAusdruck.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.numFuß, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numKopf, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numUnten, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numRechts, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numOben, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numLinks, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.nudZoom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tapExport.ResumeLayout(False)
        Me.tapExport.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cboEndColumn As Windows.Forms.ComboBox
    Friend WithEvents Label6 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents cboStartColumn As Windows.Forms.ComboBox
    Friend WithEvents Label5 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents btnExcelExport As Windows.Forms.Button
    Friend WithEvents txtName As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents chkOnlyData As Windows.Forms.CheckBox
    Friend WithEvents lblFolder As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents Label10 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents Label8 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents cboOrientation As Windows.Forms.ComboBox
    Friend WithEvents btnExcelExportLocation As Windows.Forms.Button
    Friend WithEvents lblSpread As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents btnDrucken As Windows.Forms.Button
    Friend WithEvents chkSmartprint As Windows.Forms.CheckBox
    Friend WithEvents Label1 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents cboZiel As Windows.Forms.ComboBox
    Friend WithEvents Label3 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents FolderBrowserDialog As Windows.Forms.FolderBrowserDialog
    Friend WithEvents tabSpreadOutput As Windows.Forms.TabControl
    Friend WithEvents tapAusdruck As Windows.Forms.TabPage
    Friend WithEvents tapExport As Windows.Forms.TabPage
    Friend WithEvents Label7 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents nudZoom As Windows.Forms.NumericUpDown
    Friend WithEvents Label2 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents Panel1 As Windows.Forms.Panel
    Friend WithEvents ToolTip As Windows.Forms.ToolTip
    Friend WithEvents Label4 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents chkInFarbeDrucken As Windows.Forms.CheckBox
    Friend WithEvents Label9 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents GroupBox1 As Windows.Forms.GroupBox
    Friend WithEvents Label21 As Windows.Forms.Label
    Friend WithEvents numFuß As Windows.Forms.NumericUpDown
    Friend WithEvents Label22 As Windows.Forms.Label
    Friend WithEvents Label19 As Windows.Forms.Label
    Friend WithEvents numKopf As Windows.Forms.NumericUpDown
    Friend WithEvents Label20 As Windows.Forms.Label
    Friend WithEvents Label17 As Windows.Forms.Label
    Friend WithEvents numUnten As Windows.Forms.NumericUpDown
    Friend WithEvents Label18 As Windows.Forms.Label
    Friend WithEvents Label15 As Windows.Forms.Label
    Friend WithEvents numRechts As Windows.Forms.NumericUpDown
    Friend WithEvents Label16 As Windows.Forms.Label
    Friend WithEvents Label13 As Windows.Forms.Label
    Friend WithEvents numOben As Windows.Forms.NumericUpDown
    Friend WithEvents Label14 As Windows.Forms.Label
    Friend WithEvents Label12 As Windows.Forms.Label
    Friend WithEvents numLinks As Windows.Forms.NumericUpDown
    Friend WithEvents Label11 As Windows.Forms.Label
End Class
