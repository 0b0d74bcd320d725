<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Splash
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.lblApplicationVersion = New System.Windows.Forms.Label()
        Me.lblApplicationTitle = New System.Windows.Forms.Label()
        Me.picApplicationImage = New System.Windows.Forms.PictureBox()
        Me.lblApplicationCopyright = New System.Windows.Forms.Label()
        Me.lblApplicationRevision = New System.Windows.Forms.Label()
        Me.pnlHeader = New System.Windows.Forms.Panel()
        Me.picApplicationIcon = New System.Windows.Forms.PictureBox()
        Me.lblApplicationSlogan = New System.Windows.Forms.Label()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.pnlFooter = New System.Windows.Forms.Panel()
        Me.btnWeiter = New System.Windows.Forms.Button()
        Me.btnAktivieren = New System.Windows.Forms.Button()
        Me.lblApplicationStatus = New System.Windows.Forms.Label()
        Me.picStatus = New System.Windows.Forms.PictureBox()
        Me.pnlBody = New System.Windows.Forms.Panel()
        Me.tlpLicenses = New System.Windows.Forms.TableLayoutPanel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        CType(Me.picApplicationImage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlHeader.SuspendLayout()
        CType(Me.picApplicationIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlFooter.SuspendLayout()
        CType(Me.picStatus, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlBody.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 20000
        '
        'lblApplicationVersion
        '
        Me.lblApplicationVersion.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblApplicationVersion.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblApplicationVersion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblApplicationVersion.Location = New System.Drawing.Point(466, 53)
        Me.lblApplicationVersion.Margin = New System.Windows.Forms.Padding(3)
        Me.lblApplicationVersion.Name = "lblApplicationVersion"
        Me.lblApplicationVersion.Size = New System.Drawing.Size(250, 20)
        Me.lblApplicationVersion.TabIndex = 6
        Me.lblApplicationVersion.Text = "lblApplicationVersion"
        Me.lblApplicationVersion.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblApplicationTitle
        '
        Me.lblApplicationTitle.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblApplicationTitle.AutoSize = True
        Me.lblApplicationTitle.Font = New System.Drawing.Font("Arial", 19.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblApplicationTitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblApplicationTitle.Location = New System.Drawing.Point(194, 18)
        Me.lblApplicationTitle.Margin = New System.Windows.Forms.Padding(3)
        Me.lblApplicationTitle.Name = "lblApplicationTitle"
        Me.lblApplicationTitle.Size = New System.Drawing.Size(244, 30)
        Me.lblApplicationTitle.TabIndex = 8
        Me.lblApplicationTitle.Text = "lblApplicationTitle"
        '
        'picApplicationImage
        '
        Me.picApplicationImage.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picApplicationImage.BackColor = System.Drawing.Color.Transparent
        Me.picApplicationImage.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.picApplicationImage.Location = New System.Drawing.Point(10, 10)
        Me.picApplicationImage.Name = "picApplicationImage"
        Me.picApplicationImage.Size = New System.Drawing.Size(150, 86)
        Me.picApplicationImage.TabIndex = 9
        Me.picApplicationImage.TabStop = False
        '
        'lblApplicationCopyright
        '
        Me.lblApplicationCopyright.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblApplicationCopyright.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblApplicationCopyright.Location = New System.Drawing.Point(623, 78)
        Me.lblApplicationCopyright.Margin = New System.Windows.Forms.Padding(3)
        Me.lblApplicationCopyright.Name = "lblApplicationCopyright"
        Me.lblApplicationCopyright.Size = New System.Drawing.Size(137, 13)
        Me.lblApplicationCopyright.TabIndex = 10
        Me.lblApplicationCopyright.Text = "lblApplicationCopyright"
        '
        'lblApplicationRevision
        '
        Me.lblApplicationRevision.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblApplicationRevision.AutoSize = True
        Me.lblApplicationRevision.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblApplicationRevision.ForeColor = System.Drawing.Color.Gray
        Me.lblApplicationRevision.Location = New System.Drawing.Point(713, 57)
        Me.lblApplicationRevision.Margin = New System.Windows.Forms.Padding(3)
        Me.lblApplicationRevision.Name = "lblApplicationRevision"
        Me.lblApplicationRevision.Size = New System.Drawing.Size(128, 14)
        Me.lblApplicationRevision.TabIndex = 12
        Me.lblApplicationRevision.Text = "lblApplicationRevision"
        '
        'pnlHeader
        '
        Me.pnlHeader.Controls.Add(Me.picApplicationIcon)
        Me.pnlHeader.Controls.Add(Me.lblApplicationSlogan)
        Me.pnlHeader.Controls.Add(Me.picApplicationImage)
        Me.pnlHeader.Controls.Add(Me.lblApplicationRevision)
        Me.pnlHeader.Controls.Add(Me.lblApplicationCopyright)
        Me.pnlHeader.Controls.Add(Me.lblApplicationTitle)
        Me.pnlHeader.Controls.Add(Me.lblApplicationVersion)
        Me.pnlHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlHeader.Location = New System.Drawing.Point(0, 0)
        Me.pnlHeader.Margin = New System.Windows.Forms.Padding(2)
        Me.pnlHeader.Name = "pnlHeader"
        Me.pnlHeader.Size = New System.Drawing.Size(770, 96)
        Me.pnlHeader.TabIndex = 13
        '
        'picApplicationIcon
        '
        Me.picApplicationIcon.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picApplicationIcon.BackColor = System.Drawing.Color.Transparent
        Me.picApplicationIcon.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.picApplicationIcon.Location = New System.Drawing.Point(721, 10)
        Me.picApplicationIcon.Name = "picApplicationIcon"
        Me.picApplicationIcon.Size = New System.Drawing.Size(38, 38)
        Me.picApplicationIcon.TabIndex = 14
        Me.picApplicationIcon.TabStop = False
        '
        'lblApplicationSlogan
        '
        Me.lblApplicationSlogan.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblApplicationSlogan.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblApplicationSlogan.Location = New System.Drawing.Point(218, 51)
        Me.lblApplicationSlogan.Margin = New System.Windows.Forms.Padding(3)
        Me.lblApplicationSlogan.Name = "lblApplicationSlogan"
        Me.lblApplicationSlogan.Size = New System.Drawing.Size(323, 20)
        Me.lblApplicationSlogan.TabIndex = 13
        Me.lblApplicationSlogan.Text = "lblApplicationSlogan"
        Me.lblApplicationSlogan.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label34
        '
        Me.Label34.AutoSize = True
        Me.Label34.BackColor = System.Drawing.Color.Transparent
        Me.Label34.Location = New System.Drawing.Point(18, 13)
        Me.Label34.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(95, 13)
        Me.Label34.TabIndex = 15
        Me.Label34.Text = "Lizensierte Module"
        '
        'pnlFooter
        '
        Me.pnlFooter.Controls.Add(Me.btnWeiter)
        Me.pnlFooter.Controls.Add(Me.btnAktivieren)
        Me.pnlFooter.Controls.Add(Me.lblApplicationStatus)
        Me.pnlFooter.Controls.Add(Me.picStatus)
        Me.pnlFooter.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlFooter.Location = New System.Drawing.Point(0, 429)
        Me.pnlFooter.Margin = New System.Windows.Forms.Padding(2)
        Me.pnlFooter.Name = "pnlFooter"
        Me.pnlFooter.Size = New System.Drawing.Size(770, 51)
        Me.pnlFooter.TabIndex = 16
        '
        'btnWeiter
        '
        Me.btnWeiter.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnWeiter.BackColor = System.Drawing.Color.Transparent
        Me.btnWeiter.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnWeiter.Location = New System.Drawing.Point(646, 12)
        Me.btnWeiter.Margin = New System.Windows.Forms.Padding(2)
        Me.btnWeiter.Name = "btnWeiter"
        Me.btnWeiter.Size = New System.Drawing.Size(113, 30)
        Me.btnWeiter.TabIndex = 18
        Me.btnWeiter.Text = "Weiter"
        Me.btnWeiter.UseVisualStyleBackColor = False
        '
        'btnAktivieren
        '
        Me.btnAktivieren.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAktivieren.BackColor = System.Drawing.Color.Transparent
        Me.btnAktivieren.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnAktivieren.Location = New System.Drawing.Point(519, 12)
        Me.btnAktivieren.Margin = New System.Windows.Forms.Padding(2)
        Me.btnAktivieren.Name = "btnAktivieren"
        Me.btnAktivieren.Size = New System.Drawing.Size(113, 30)
        Me.btnAktivieren.TabIndex = 17
        Me.btnAktivieren.Text = "Aktivierung"
        Me.btnAktivieren.UseVisualStyleBackColor = False
        '
        'lblApplicationStatus
        '
        Me.lblApplicationStatus.Location = New System.Drawing.Point(72, 14)
        Me.lblApplicationStatus.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblApplicationStatus.Name = "lblApplicationStatus"
        Me.lblApplicationStatus.Size = New System.Drawing.Size(443, 26)
        Me.lblApplicationStatus.TabIndex = 16
        Me.lblApplicationStatus.Text = "lblApplicationStatus"
        '
        'picStatus
        '
        Me.picStatus.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picStatus.BackColor = System.Drawing.Color.Transparent
        Me.picStatus.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.picStatus.Location = New System.Drawing.Point(10, 0)
        Me.picStatus.Name = "picStatus"
        Me.picStatus.Size = New System.Drawing.Size(51, 51)
        Me.picStatus.TabIndex = 15
        Me.picStatus.TabStop = False
        '
        'pnlBody
        '
        Me.pnlBody.Controls.Add(Me.tlpLicenses)
        Me.pnlBody.Controls.Add(Me.Label34)
        Me.pnlBody.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlBody.Location = New System.Drawing.Point(0, 96)
        Me.pnlBody.Margin = New System.Windows.Forms.Padding(2)
        Me.pnlBody.Name = "pnlBody"
        Me.pnlBody.Size = New System.Drawing.Size(770, 333)
        Me.pnlBody.TabIndex = 17
        '
        'tlpLicenses
        '
        Me.tlpLicenses.ColumnCount = 2
        Me.tlpLicenses.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpLicenses.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.tlpLicenses.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tlpLicenses.Location = New System.Drawing.Point(30, 29)
        Me.tlpLicenses.Margin = New System.Windows.Forms.Padding(2)
        Me.tlpLicenses.Name = "tlpLicenses"
        Me.tlpLicenses.RowCount = 1
        Me.tlpLicenses.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.tlpLicenses.Size = New System.Drawing.Size(394, 288)
        Me.tlpLicenses.TabIndex = 16
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(3, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(127, 17)
        Me.Label1.TabIndex = 16
        Me.Label1.Text = "Lizensierte Module"
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.Controls.Add(Me.pnlBody)
        Me.Panel1.Controls.Add(Me.pnlFooter)
        Me.Panel1.Controls.Add(Me.pnlHeader)
        Me.Panel1.Location = New System.Drawing.Point(12, 12)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(770, 480)
        Me.Panel1.TabIndex = 17
        '
        'Splash
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(794, 504)
        Me.ControlBox = False
        Me.Controls.Add(Me.Panel1)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Splash"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        CType(Me.picApplicationImage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlHeader.ResumeLayout(False)
        Me.pnlHeader.PerformLayout()
        CType(Me.picApplicationIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlFooter.ResumeLayout(False)
        CType(Me.picStatus, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBody.ResumeLayout(False)
        Me.pnlBody.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Timer1 As Timer
    Friend WithEvents lblApplicationVersion As Label
    Friend WithEvents lblApplicationTitle As Label
    Friend WithEvents picApplicationImage As PictureBox
    Friend WithEvents lblApplicationCopyright As Label
    Friend WithEvents lblApplicationRevision As Label
    Friend WithEvents pnlHeader As Panel
    Friend WithEvents Label34 As Label
    Friend WithEvents lblApplicationSlogan As Label
    Friend WithEvents picApplicationIcon As PictureBox
    Friend WithEvents pnlFooter As Panel
    Friend WithEvents picStatus As PictureBox
    Friend WithEvents pnlBody As Panel
    Friend WithEvents Label1 As Label
    Friend WithEvents tlpLicenses As TableLayoutPanel
    Friend WithEvents lblApplicationStatus As Label
    Friend WithEvents btnWeiter As Button
    Friend WithEvents btnAktivieren As Button
    Friend WithEvents Panel1 As Panel
End Class
