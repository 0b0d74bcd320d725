<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SerNrAuswahl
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
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance4 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance5 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance6 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance7 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SerNrAuswahl))
        Dim Appearance8 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance9 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance10 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance11 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim ColumnHeader_0 As Infragistics.Win.UltraWinListView.UltraListViewSubItemColumn = New Infragistics.Win.UltraWinListView.UltraListViewSubItemColumn("Ver.")
        Dim ColumnHeader_1 As Infragistics.Win.UltraWinListView.UltraListViewSubItemColumn = New Infragistics.Win.UltraWinListView.UltraListViewSubItemColumn("Art")
        Dim ColumnHeader_2 As Infragistics.Win.UltraWinListView.UltraListViewSubItemColumn = New Infragistics.Win.UltraWinListView.UltraListViewSubItemColumn("Seriennummer")
        Dim ColumnHeader_3 As Infragistics.Win.UltraWinListView.UltraListViewSubItemColumn = New Infragistics.Win.UltraWinListView.UltraListViewSubItemColumn("ID")
        Dim Appearance12 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance13 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Me.UltraLabel5 = New Infragistics.Win.Misc.UltraLabel()
        Me.ugrpYourData = New Infragistics.Win.Misc.UltraGroupBox()
        Me.lblFileName = New Infragistics.Win.Misc.UltraLabel()
        Me.lblFilePath = New Infragistics.Win.Misc.UltraLabel()
        Me.btnFolder = New Infragistics.Win.Misc.UltraButton()
        Me.btnDesktop = New Infragistics.Win.Misc.UltraButton()
        Me.btnPfadMerken = New Infragistics.Win.Misc.UltraButton()
        Me.btnÜbernehmen = New Infragistics.Win.Misc.UltraButton()
        Me.grpSerials = New Infragistics.Win.Misc.UltraGroupBox()
        Me.uchkOnlyCurrent = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.lvSerials = New Infragistics.Win.UltraWinListView.UltraListView()
        Me.pnlSerialHinweis = New Infragistics.Win.Misc.UltraPanel()
        Me.UltraLabel1 = New Infragistics.Win.Misc.UltraLabel()
        Me.lblInfo = New Infragistics.Win.Misc.UltraLabel()
        CType(Me.ugrpYourData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ugrpYourData.SuspendLayout()
        CType(Me.grpSerials, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpSerials.SuspendLayout()
        CType(Me.uchkOnlyCurrent, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lvSerials, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlSerialHinweis.ClientArea.SuspendLayout()
        Me.pnlSerialHinweis.SuspendLayout()
        Me.SuspendLayout()
        '
        'UltraLabel5
        '
        Appearance1.FontData.SizeInPoints = 12.0!
        Appearance1.FontData.StrikeoutAsString = "False"
        Me.UltraLabel5.Appearance = Appearance1
        Me.UltraLabel5.AutoSize = True
        Me.UltraLabel5.Location = New System.Drawing.Point(15, 15)
        Me.UltraLabel5.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.UltraLabel5.Name = "UltraLabel5"
        Me.UltraLabel5.Size = New System.Drawing.Size(749, 32)
        Me.UltraLabel5.TabIndex = 7
        Me.UltraLabel5.Text = "Bitte wählen Sie Ihre Kundendatei mit Ihren Seriennummern aus."
        '
        'ugrpYourData
        '
        Me.ugrpYourData.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Appearance2.BackColor = System.Drawing.Color.Transparent
        Appearance2.FontData.SizeInPoints = 13.0!
        Me.ugrpYourData.Appearance = Appearance2
        Me.ugrpYourData.Controls.Add(Me.lblFileName)
        Me.ugrpYourData.Controls.Add(Me.lblFilePath)
        Me.ugrpYourData.Controls.Add(Me.btnFolder)
        Me.ugrpYourData.Controls.Add(Me.btnDesktop)
        Me.ugrpYourData.Controls.Add(Me.btnPfadMerken)
        Appearance3.BackColor = System.Drawing.Color.FromArgb(CType(CType(80, Byte), Integer), CType(CType(199, Byte), Integer), CType(CType(29, Byte), Integer))
        Appearance3.BackGradientStyle = CType(14, Infragistics.Win.GradientStyle)
        Me.ugrpYourData.HeaderAppearance = Appearance3
        Me.ugrpYourData.Location = New System.Drawing.Point(15, 52)
        Me.ugrpYourData.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.ugrpYourData.Name = "ugrpYourData"
        Me.ugrpYourData.Size = New System.Drawing.Size(768, 145)
        Me.ugrpYourData.TabIndex = 24
        Me.ugrpYourData.Text = "Quelle"
        Me.ugrpYourData.ViewStyle = Infragistics.Win.Misc.GroupBoxViewStyle.Office2003
        '
        'lblFileName
        '
        Appearance4.FontData.SizeInPoints = 12.0!
        Appearance4.FontData.StrikeoutAsString = "False"
        Me.lblFileName.Appearance = Appearance4
        Me.lblFileName.Location = New System.Drawing.Point(200, 94)
        Me.lblFileName.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.lblFileName.Name = "lblFileName"
        Me.lblFileName.Size = New System.Drawing.Size(462, 26)
        Me.lblFileName.TabIndex = 9
        '
        'lblFilePath
        '
        Appearance5.FontData.SizeInPoints = 12.0!
        Appearance5.ForeColor = System.Drawing.Color.Blue
        Me.lblFilePath.Appearance = Appearance5
        Appearance6.FontData.SizeInPoints = 12.0!
        Appearance6.FontData.UnderlineAsString = "True"
        Appearance6.ForeColor = System.Drawing.Color.Blue
        Me.lblFilePath.HotTrackAppearance = Appearance6
        Me.lblFilePath.Location = New System.Drawing.Point(200, 60)
        Me.lblFilePath.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.lblFilePath.Name = "lblFilePath"
        Me.lblFilePath.Size = New System.Drawing.Size(462, 26)
        Me.lblFilePath.TabIndex = 8
        Me.lblFilePath.UseHotTracking = Infragistics.Win.DefaultableBoolean.[True]
        '
        'btnFolder
        '
        Appearance7.Image = CType(resources.GetObject("Appearance6.Image"), Object)
        Appearance7.ImageHAlign = Infragistics.Win.HAlign.Center
        Appearance7.ImageVAlign = Infragistics.Win.VAlign.Top
        Me.btnFolder.Appearance = Appearance7
        Me.btnFolder.ImageSize = New System.Drawing.Size(40, 40)
        Me.btnFolder.Location = New System.Drawing.Point(111, 48)
        Me.btnFolder.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.btnFolder.Name = "btnFolder"
        Me.btnFolder.Size = New System.Drawing.Size(81, 81)
        Me.btnFolder.TabIndex = 2
        Me.btnFolder.Text = "Ordner"
        '
        'btnDesktop
        '
        Appearance8.Image = CType(resources.GetObject("Appearance7.Image"), Object)
        Appearance8.ImageHAlign = Infragistics.Win.HAlign.Center
        Appearance8.ImageVAlign = Infragistics.Win.VAlign.Top
        Me.btnDesktop.Appearance = Appearance8
        Me.btnDesktop.ImageSize = New System.Drawing.Size(40, 40)
        Me.btnDesktop.Location = New System.Drawing.Point(22, 48)
        Me.btnDesktop.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.btnDesktop.Name = "btnDesktop"
        Me.btnDesktop.Size = New System.Drawing.Size(81, 81)
        Me.btnDesktop.TabIndex = 1
        Me.btnDesktop.Text = "Desktop"
        '
        'btnPfadMerken
        '
        Me.btnPfadMerken.Location = New System.Drawing.Point(670, 48)
        Me.btnPfadMerken.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.btnPfadMerken.Name = "btnPfadMerken"
        Me.btnPfadMerken.Size = New System.Drawing.Size(81, 81)
        Me.btnPfadMerken.TabIndex = 0
        Me.btnPfadMerken.Text = "Pfad" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "merken"
        Me.btnPfadMerken.Visible = False
        '
        'btnÜbernehmen
        '
        Me.btnÜbernehmen.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Appearance9.Image = CType(resources.GetObject("Appearance9.Image"), Object)
        Appearance9.ImageHAlign = Infragistics.Win.HAlign.Right
        Appearance9.ImageVAlign = Infragistics.Win.VAlign.Middle
        Me.btnÜbernehmen.Appearance = Appearance9
        Me.btnÜbernehmen.ImageSize = New System.Drawing.Size(26, 26)
        Me.btnÜbernehmen.Location = New System.Drawing.Point(638, 474)
        Me.btnÜbernehmen.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.btnÜbernehmen.Name = "btnÜbernehmen"
        Me.btnÜbernehmen.Size = New System.Drawing.Size(145, 39)
        Me.btnÜbernehmen.TabIndex = 25
        Me.btnÜbernehmen.Text = "Übernehmen"
        '
        'grpSerials
        '
        Me.grpSerials.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Appearance10.BackColor = System.Drawing.Color.Transparent
        Appearance10.FontData.SizeInPoints = 13.0!
        Me.grpSerials.Appearance = Appearance10
        Me.grpSerials.Controls.Add(Me.uchkOnlyCurrent)
        Me.grpSerials.Controls.Add(Me.lvSerials)
        Appearance11.BackColor = System.Drawing.Color.FromArgb(CType(CType(80, Byte), Integer), CType(CType(199, Byte), Integer), CType(CType(29, Byte), Integer))
        Appearance11.BackGradientStyle = CType(14, Infragistics.Win.GradientStyle)
        Me.grpSerials.HeaderAppearance = Appearance11
        Me.grpSerials.Location = New System.Drawing.Point(15, 206)
        Me.grpSerials.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.grpSerials.Name = "grpSerials"
        Me.grpSerials.Size = New System.Drawing.Size(768, 260)
        Me.grpSerials.TabIndex = 26
        Me.grpSerials.Text = "Seriennummern"
        Me.grpSerials.ViewStyle = Infragistics.Win.Misc.GroupBoxViewStyle.Office2003
        '
        'uchkOnlyCurrent
        '
        Me.uchkOnlyCurrent.Checked = True
        Me.uchkOnlyCurrent.CheckState = System.Windows.Forms.CheckState.Checked
        Me.uchkOnlyCurrent.Location = New System.Drawing.Point(6, 36)
        Me.uchkOnlyCurrent.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.uchkOnlyCurrent.Name = "uchkOnlyCurrent"
        Me.uchkOnlyCurrent.Size = New System.Drawing.Size(201, 25)
        Me.uchkOnlyCurrent.TabIndex = 1
        Me.uchkOnlyCurrent.Text = "Nur für dieses Programm"
        '
        'lvSerials
        '
        Me.lvSerials.ItemSettings.AllowEdit = Infragistics.Win.DefaultableBoolean.[False]
        Me.lvSerials.ItemSettings.HideSelection = False
        Me.lvSerials.ItemSettings.SelectionType = Infragistics.Win.UltraWinListView.SelectionType.Extended
        Me.lvSerials.Location = New System.Drawing.Point(6, 66)
        Me.lvSerials.MainColumn.AllowMoving = Infragistics.Win.DefaultableBoolean.[False]
        Me.lvSerials.MainColumn.AllowSizing = Infragistics.Win.DefaultableBoolean.[False]
        Me.lvSerials.MainColumn.Key = "Programm"
        Me.lvSerials.MainColumn.VisiblePositionInDetailsView = 1
        Me.lvSerials.MainColumn.Width = 120
        Me.lvSerials.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.lvSerials.Name = "lvSerials"
        ColumnHeader_0.Key = "Ver."
        ColumnHeader_0.VisiblePositionInDetailsView = 2
        ColumnHeader_0.Width = 40
        ColumnHeader_1.Key = "Art"
        ColumnHeader_1.VisiblePositionInDetailsView = 3
        ColumnHeader_1.Width = 140
        ColumnHeader_2.Key = "Seriennummer"
        ColumnHeader_2.VisiblePositionInDetailsView = 4
        ColumnHeader_2.Width = 230
        ColumnHeader_3.Key = "ID"
        ColumnHeader_3.VisiblePositionInDetailsView = 0
        ColumnHeader_3.Width = 55
        Me.lvSerials.SubItemColumns.AddRange(New Infragistics.Win.UltraWinListView.UltraListViewSubItemColumn() {ColumnHeader_0, ColumnHeader_1, ColumnHeader_2, ColumnHeader_3})
        Me.lvSerials.Size = New System.Drawing.Size(755, 188)
        Me.lvSerials.TabIndex = 0
        Me.lvSerials.Text = "UltraListView1"
        Me.lvSerials.View = Infragistics.Win.UltraWinListView.UltraListViewStyle.Details
        Me.lvSerials.ViewSettingsDetails.AllowColumnMoving = False
        Me.lvSerials.ViewSettingsDetails.AllowColumnSizing = False
        Me.lvSerials.ViewSettingsDetails.FullRowSelect = True
        Me.lvSerials.ViewSettingsDetails.ImageSize = New System.Drawing.Size(0, 0)
        Me.lvSerials.ViewSettingsDetails.NullText = "Es wurden keine Seriennummern gefunden!"
        '
        'pnlSerialHinweis
        '
        Me.pnlSerialHinweis.ClientArea.Controls.Add(Me.UltraLabel1)
        Me.pnlSerialHinweis.Location = New System.Drawing.Point(591, 205)
        Me.pnlSerialHinweis.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.pnlSerialHinweis.Name = "pnlSerialHinweis"
        Me.pnlSerialHinweis.Size = New System.Drawing.Size(191, 41)
        Me.pnlSerialHinweis.TabIndex = 0
        Me.pnlSerialHinweis.Visible = False
        '
        'UltraLabel1
        '
        Appearance12.FontData.SizeInPoints = 12.0!
        Appearance12.FontData.StrikeoutAsString = "False"
        Appearance12.ForeColor = System.Drawing.Color.Red
        Appearance12.TextHAlignAsString = "Center"
        Appearance12.TextVAlignAsString = "Middle"
        Me.UltraLabel1.Appearance = Appearance12
        Me.UltraLabel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UltraLabel1.Location = New System.Drawing.Point(0, 0)
        Me.UltraLabel1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.UltraLabel1.Name = "UltraLabel1"
        Me.UltraLabel1.Size = New System.Drawing.Size(191, 41)
        Me.UltraLabel1.TabIndex = 8
        Me.UltraLabel1.Text = resources.GetString("UltraLabel1.Text")
        '
        'lblInfo
        '
        Appearance13.FontData.SizeInPoints = 11.0!
        Appearance13.TextVAlignAsString = "Middle"
        Me.lblInfo.Appearance = Appearance13
        Me.lblInfo.Location = New System.Drawing.Point(21, 474)
        Me.lblInfo.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(609, 39)
        Me.lblInfo.TabIndex = 27
        '
        'SerNrAuswahl
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(798, 516)
        Me.Controls.Add(Me.lblInfo)
        Me.Controls.Add(Me.pnlSerialHinweis)
        Me.Controls.Add(Me.grpSerials)
        Me.Controls.Add(Me.btnÜbernehmen)
        Me.Controls.Add(Me.ugrpYourData)
        Me.Controls.Add(Me.UltraLabel5)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Name = "SerNrAuswahl"
        Me.Text = "Seriennummern Datei"
        CType(Me.ugrpYourData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ugrpYourData.ResumeLayout(False)
        CType(Me.grpSerials, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpSerials.ResumeLayout(False)
        CType(Me.uchkOnlyCurrent, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lvSerials, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlSerialHinweis.ClientArea.ResumeLayout(False)
        Me.pnlSerialHinweis.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents UltraLabel5 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents ugrpYourData As Infragistics.Win.Misc.UltraGroupBox
    Friend WithEvents btnÜbernehmen As Infragistics.Win.Misc.UltraButton
    Friend WithEvents grpSerials As Infragistics.Win.Misc.UltraGroupBox
    Friend WithEvents lblFileName As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents lblFilePath As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents btnFolder As Infragistics.Win.Misc.UltraButton
    Friend WithEvents btnDesktop As Infragistics.Win.Misc.UltraButton
    Friend WithEvents btnPfadMerken As Infragistics.Win.Misc.UltraButton
    Friend WithEvents pnlSerialHinweis As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents UltraLabel1 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents uchkOnlyCurrent As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents lvSerials As Infragistics.Win.UltraWinListView.UltraListView
    Friend WithEvents lblInfo As Infragistics.Win.Misc.UltraLabel
End Class
