Imports Infragistics.Win.UltraWinTabControl

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FLizenzsierung
    Inherits System.Windows.Forms.Form

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    Private Sub InitializeComponent()
        Me.TabMain = New UltraTabControl()
        Me.tabSerial = New UltraTabPageControl()
        Me.tabActivation = New UltraTabPageControl()
        Me.tabModule = New UltraTabPageControl()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.lblSeriennummer = New System.Windows.Forms.Label()
        Me.txtSeriennummer = New System.Windows.Forms.TextBox()
        Me.btnSeriennummer = New System.Windows.Forms.Button()
        Me.lblKunde = New System.Windows.Forms.Label()
        Me.lblNutzercode = New System.Windows.Forms.Label()
        Me.txtNutzercode = New System.Windows.Forms.TextBox()
        Me.lblNutzercodeAblauf = New System.Windows.Forms.Label()
        Me.lblAktivierungscode = New System.Windows.Forms.Label()
        Me.txtAktivierungscode = New System.Windows.Forms.TextBox()
        Me.btnAktivieren = New System.Windows.Forms.Button()
        Me.lblAktivierungAblauf = New System.Windows.Forms.Label()
        Me.lvModule = New System.Windows.Forms.ListView()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblStatus
        '
        Me.lblStatus.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(520, 40)
        Me.lblStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'tabSerial
        '
        Me.lblSeriennummer.Location = New System.Drawing.Point(12, 16)
        Me.lblSeriennummer.Size = New System.Drawing.Size(480, 20)
        Me.lblSeriennummer.Text = "Seriennummer (Programm-Kunde-Prüfnummer-Version-Kennung):"
        Me.txtSeriennummer.Location = New System.Drawing.Point(12, 40)
        Me.txtSeriennummer.Name = "txtSeriennummer"
        Me.txtSeriennummer.Size = New System.Drawing.Size(360, 22)
        Me.btnSeriennummer.Location = New System.Drawing.Point(380, 38)
        Me.btnSeriennummer.Name = "btnSeriennummer"
        Me.btnSeriennummer.Size = New System.Drawing.Size(112, 26)
        Me.btnSeriennummer.Text = "Übernehmen"
        Me.lblKunde.Location = New System.Drawing.Point(12, 76)
        Me.lblKunde.Name = "lblKunde"
        Me.lblKunde.Size = New System.Drawing.Size(480, 60)
        Me.tabSerial.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblSeriennummer, Me.txtSeriennummer, Me.btnSeriennummer, Me.lblKunde})
        '
        'tabActivation
        '
        Me.lblNutzercode.Location = New System.Drawing.Point(12, 16)
        Me.lblNutzercode.Size = New System.Drawing.Size(480, 20)
        Me.lblNutzercode.Text = "Nutzercode (bitte an uns senden):"
        Me.txtNutzercode.Location = New System.Drawing.Point(12, 40)
        Me.txtNutzercode.Name = "txtNutzercode"
        Me.txtNutzercode.ReadOnly = True
        Me.txtNutzercode.Size = New System.Drawing.Size(480, 22)
        Me.lblNutzercodeAblauf.Location = New System.Drawing.Point(12, 66)
        Me.lblNutzercodeAblauf.Name = "lblNutzercodeAblauf"
        Me.lblNutzercodeAblauf.Size = New System.Drawing.Size(480, 20)
        Me.lblAktivierungscode.Location = New System.Drawing.Point(12, 100)
        Me.lblAktivierungscode.Size = New System.Drawing.Size(480, 20)
        Me.lblAktivierungscode.Text = "Aktivierungscode:"
        Me.txtAktivierungscode.Location = New System.Drawing.Point(12, 124)
        Me.txtAktivierungscode.Name = "txtAktivierungscode"
        Me.txtAktivierungscode.Size = New System.Drawing.Size(360, 22)
        Me.btnAktivieren.Location = New System.Drawing.Point(380, 122)
        Me.btnAktivieren.Name = "btnAktivieren"
        Me.btnAktivieren.Size = New System.Drawing.Size(112, 26)
        Me.btnAktivieren.Text = "Aktivieren"
        Me.lblAktivierungAblauf.Location = New System.Drawing.Point(12, 156)
        Me.lblAktivierungAblauf.Name = "lblAktivierungAblauf"
        Me.lblAktivierungAblauf.Size = New System.Drawing.Size(480, 20)
        Me.tabActivation.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblNutzercode, Me.txtNutzercode, Me.lblNutzercodeAblauf, Me.lblAktivierungscode, Me.txtAktivierungscode, Me.btnAktivieren, Me.lblAktivierungAblauf})
        '
        'tabModule
        '
        Me.lvModule.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvModule.FullRowSelect = True
        Me.lvModule.Name = "lvModule"
        Me.lvModule.View = System.Windows.Forms.View.Details
        Me.lvModule.Columns.Add("Modul / Grenze", 360)
        Me.lvModule.Columns.Add("Wert", 120)
        Me.tabModule.Controls.Add(Me.lvModule)
        '
        'TabMain
        '
        Me.TabMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabMain.Name = "TabMain"
        Me.TabMain.AddPage(Me.tabSerial, "Seriennummer")
        Me.TabMain.AddPage(Me.tabActivation, "Aktivierung")
        Me.TabMain.AddPage(Me.tabModule, "Module")
        '
        'btnClose
        '
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(520, 30)
        Me.btnClose.Text = "Schließen"
        '
        'FLizenzsierung
        '
        Me.AcceptButton = Me.btnSeriennummer
        Me.CancelButton = Me.btnClose
        Me.ClientSize = New System.Drawing.Size(520, 300)
        Me.Controls.Add(Me.TabMain)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.btnClose)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FLizenzsierung"
        Me.Text = "Lizenzierung"
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents TabMain As UltraTabControl
    Friend WithEvents tabSerial As UltraTabPageControl
    Friend WithEvents tabActivation As UltraTabPageControl
    Friend WithEvents tabModule As UltraTabPageControl
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents lblSeriennummer As System.Windows.Forms.Label
    Friend WithEvents txtSeriennummer As System.Windows.Forms.TextBox
    Friend WithEvents btnSeriennummer As System.Windows.Forms.Button
    Friend WithEvents lblKunde As System.Windows.Forms.Label
    Friend WithEvents lblNutzercode As System.Windows.Forms.Label
    Friend WithEvents txtNutzercode As System.Windows.Forms.TextBox
    Friend WithEvents lblNutzercodeAblauf As System.Windows.Forms.Label
    Friend WithEvents lblAktivierungscode As System.Windows.Forms.Label
    Friend WithEvents txtAktivierungscode As System.Windows.Forms.TextBox
    Friend WithEvents btnAktivieren As System.Windows.Forms.Button
    Friend WithEvents lblAktivierungAblauf As System.Windows.Forms.Label
    Friend WithEvents lvModule As System.Windows.Forms.ListView
    Friend WithEvents btnClose As System.Windows.Forms.Button
End Class
