<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LizenzRefreshWindow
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LizenzRefreshWindow))
        Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Me.prgDownload = New Infragistics.Win.UltraWinProgressBar.UltraProgressBar()
        Me.btnStart = New Infragistics.Win.Misc.UltraButton()
        Me.chkPing = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.lblStatus = New Infragistics.Win.Misc.UltraLabel()
        Me.lnkLizenzFolder = New System.Windows.Forms.LinkLabel()
        Me.Label1 = New Infragistics.Win.Misc.UltraLabel()
        Me.PictureBox1 = New Infragistics.Win.UltraWinEditors.UltraPictureBox()
        Me.txtProtokoll = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.btnExit = New Infragistics.Win.Misc.UltraButton()
        Me.ThePanel = New Infragistics.Win.Misc.UltraPanel()
        CType(Me.chkPing, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtProtokoll, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ThePanel.ClientArea.SuspendLayout()
        Me.ThePanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'prgDownload
        '
        Me.prgDownload.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.prgDownload.Location = New System.Drawing.Point(19, 300)
        Me.prgDownload.Name = "prgDownload"
        Me.prgDownload.Size = New System.Drawing.Size(351, 21)
        Me.prgDownload.TabIndex = 0
        Me.prgDownload.Text = "[Formatted]"
        Me.prgDownload.Visible = False
        '
        'btnStart
        '
        Me.btnStart.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnStart.Location = New System.Drawing.Point(376, 300)
        Me.btnStart.Name = "btnStart"
        Me.btnStart.Size = New System.Drawing.Size(93, 23)
        Me.btnStart.TabIndex = 1
        Me.btnStart.Text = "Start"
        '
        'chkPing
        '
        Me.chkPing.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkPing.Location = New System.Drawing.Point(205, 327)
        Me.chkPing.Name = "chkPing"
        Me.chkPing.Size = New System.Drawing.Size(363, 17)
        Me.chkPing.TabIndex = 2
        Me.chkPing.Text = "Prüfen, ob {0} erreichbar ist"
        Me.chkPing.Visible = False
        '
        'lblStatus
        '
        Me.lblStatus.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Appearance1.TextHAlignAsString = "Left"
        Appearance1.TextVAlignAsString = "Middle"
        Me.lblStatus.Appearance = Appearance1
        Me.lblStatus.AutoSize = True
        Me.lblStatus.BackColorInternal = System.Drawing.Color.Transparent
        Me.lblStatus.Location = New System.Drawing.Point(75, 283)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(4, 14)
        Me.lblStatus.TabIndex = 3
        Me.lblStatus.Text = "   "
        Me.lblStatus.Visible = False
        '
        'lnkLizenzFolder
        '
        Me.lnkLizenzFolder.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lnkLizenzFolder.AutoSize = True
        Me.lnkLizenzFolder.Location = New System.Drawing.Point(15, 324)
        Me.lnkLizenzFolder.Name = "lnkLizenzFolder"
        Me.lnkLizenzFolder.Size = New System.Drawing.Size(110, 13)
        Me.lnkLizenzFolder.TabIndex = 4
        Me.lnkLizenzFolder.TabStop = True
        Me.lnkLizenzFolder.Text = "Zielverzeichnis öffnen"
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Appearance2.TextHAlignAsString = "Left"
        Appearance2.TextVAlignAsString = "Middle"
        Me.Label1.Appearance = Appearance2
        Me.Label1.AutoSize = True
        Me.Label1.BackColorInternal = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(18, 283)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(36, 14)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Status"
        Me.Label1.Visible = False
        '
        'PictureBox1
        '
        Me.PictureBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.PictureBox1.BorderShadowColor = System.Drawing.Color.Empty
        Me.PictureBox1.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), Object)
        Me.PictureBox1.Location = New System.Drawing.Point(-26, -20)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(225, 300)
        Me.PictureBox1.TabIndex = 6
        Me.PictureBox1.UseAppStyling = False
        Me.PictureBox1.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
        '
        'txtProtokoll
        '
        Me.txtProtokoll.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtProtokoll.Location = New System.Drawing.Point(205, 12)
        Me.txtProtokoll.Multiline = True
        Me.txtProtokoll.Name = "txtProtokoll"
        Me.txtProtokoll.ReadOnly = True
        Me.txtProtokoll.Scrollbars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtProtokoll.Size = New System.Drawing.Size(363, 268)
        Me.txtProtokoll.TabIndex = 7
        '
        'btnExit
        '
        Me.btnExit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnExit.Location = New System.Drawing.Point(475, 300)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(93, 23)
        Me.btnExit.TabIndex = 8
        Me.btnExit.Text = "Beenden"
        '
        'ThePanel
        '
        Appearance3.BackColor = System.Drawing.Color.White
        Me.ThePanel.Appearance = Appearance3
        '
        'ThePanel.ClientArea
        '
        Me.ThePanel.ClientArea.Controls.Add(Me.Label1)
        Me.ThePanel.ClientArea.Controls.Add(Me.btnExit)
        Me.ThePanel.ClientArea.Controls.Add(Me.PictureBox1)
        Me.ThePanel.ClientArea.Controls.Add(Me.txtProtokoll)
        Me.ThePanel.ClientArea.Controls.Add(Me.prgDownload)
        Me.ThePanel.ClientArea.Controls.Add(Me.btnStart)
        Me.ThePanel.ClientArea.Controls.Add(Me.chkPing)
        Me.ThePanel.ClientArea.Controls.Add(Me.lnkLizenzFolder)
        Me.ThePanel.ClientArea.Controls.Add(Me.lblStatus)
        Me.ThePanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ThePanel.Location = New System.Drawing.Point(0, 0)
        Me.ThePanel.Name = "ThePanel"
        Me.ThePanel.Size = New System.Drawing.Size(577, 353)
        Me.ThePanel.TabIndex = 9
        Me.ThePanel.UseAppStyling = False
        Me.ThePanel.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
        '
        'LizenzRefresh
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(577, 353)
        Me.ControlBox = False
        Me.Controls.Add(Me.ThePanel)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(588, 363)
        Me.Name = "LizenzRefresh"
        Me.Text = "GL LizenzRefresh"
        CType(Me.chkPing, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtProtokoll, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ThePanel.ClientArea.ResumeLayout(False)
        Me.ThePanel.ClientArea.PerformLayout()
        Me.ThePanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents prgDownload As Infragistics.Win.UltraWinProgressBar.UltraProgressBar
    Friend WithEvents btnStart As Infragistics.Win.Misc.UltraButton
    Friend WithEvents chkPing As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents lblStatus As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents lnkLizenzFolder As System.Windows.Forms.LinkLabel
    Friend WithEvents Label1 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents PictureBox1 As Infragistics.Win.UltraWinEditors.UltraPictureBox
    Friend WithEvents txtProtokoll As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents btnExit As Infragistics.Win.Misc.UltraButton
    Friend WithEvents ThePanel As Infragistics.Win.Misc.UltraPanel
End Class
