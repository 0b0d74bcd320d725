' Prints or exports a FarPoint Spread sheet through a dialog. Init must run before the form
' closes: it stores the spread and sheet, saves the sheet's print header and footer, fills their
' placeholders, lists the columns for the range combo boxes and preselects target and orientation.
' The print button copies the dialog's range, margin, color and scaling settings into the sheet's
' PrintInfo and prints. The export button saves the whole spread as an Excel file. FormClosing
' writes the saved header and footer back, so the placeholders are there again for the next use of
' the sheet.
Option Explicit On
Option Infer Off
Option Strict On

Public Class FSpreadOutput

    Public Enum ModeEnum
        Drucken
        Export
    End Enum

    Private _FpSpread As FarPoint.Win.Spread.FpSpread
    Private _SheetView As FarPoint.Win.Spread.SheetView
    ''' <summary>
    ''' Header text as it was before placeholder substitution in Init; FormClosing puts it back.
    ''' </summary>
    Private _strOldHeader As String
    Private _strOldFooter As String
    Private _Mode As ModeEnum
    ''' <summary>
    ''' Folder passed to the constructor. It is shown in lblFolder and is the folder browser's start
    ''' path, but export writes to whatever lblFolder shows.
    ''' </summary>
    Private _exportFolder As String

    Public Property Title As String
        Get
            Return lblSpread.Text
        End Get
        Set(value As String)
            lblSpread.Text = value
        End Set
    End Property

    Public Property SmartPrint() As Boolean
        Get
            Return chkSmartprint.Checked
        End Get
        Set(Value As Boolean)
            chkSmartprint.Checked = Value
        End Set
    End Property

    Public Sub New(exportFolder As String)
        'Dies ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        'Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        _exportFolder = exportFolder
    End Sub

    ''' <summary>
    ''' True selects the second tab and False the first; the current tab cannot be read back through
    ''' this property.
    ''' </summary>
    Public WriteOnly Property Export As Boolean
        Set(Value As Boolean)
            If Value Then
                tabSpreadOutput.SelectTab(1)
            Else
                tabSpreadOutput.SelectTab(0)
            End If
        End Set
    End Property

    ''' <summary>
    ''' The shorter overloads fill in today's date and empty strings, so the seven-argument Init
    ''' does all the work.
    ''' </summary>
    Public Sub Init(FpSpread As FarPoint.Win.Spread.FpSpread, HeaderRow As Integer, SheetView As FarPoint.Win.Spread.SheetView)
        Init(FpSpread, HeaderRow, SheetView, String.Empty, Date.Now.Date, String.Empty, String.Empty)
    End Sub

    Public Sub Init(FpSpread As FarPoint.Win.Spread.FpSpread, HeaderRow As Integer, SheetView As FarPoint.Win.Spread.SheetView, Titel As String)
        Init(FpSpread, HeaderRow, SheetView, Titel, Date.Now.Date, String.Empty, String.Empty)
    End Sub

    Public Sub Init(FpSpread As FarPoint.Win.Spread.FpSpread, HeaderRow As Integer, SheetView As FarPoint.Win.Spread.SheetView, Titel As String, Now As Date)
        Init(FpSpread, HeaderRow, SheetView, Titel, Now, String.Empty, String.Empty)
    End Sub

    Public Sub Init(FpSpread As FarPoint.Win.Spread.FpSpread, HeaderRow As Integer, SheetView As FarPoint.Win.Spread.SheetView, Titel As String, Now As Date, Zeitraum As String)
        Init(FpSpread, HeaderRow, SheetView, Titel, Now, Zeitraum, String.Empty)
    End Sub

    Public Sub Init(FpSpread As FarPoint.Win.Spread.FpSpread, HeaderRow As Integer, SheetView As FarPoint.Win.Spread.SheetView, Titel As String, Now As Date, Zeitraum As String, Notiz As String)
        _FpSpread = FpSpread
        _SheetView = SheetView
        ' Comparing a Date with Nothing tests for the default Date value, so an unset date falls
        ' back to today at midnight.
        If Now = Nothing Then Now = Date.Now.Date
        If String.IsNullOrEmpty(Titel) Then Titel = String.Empty
        If String.IsNullOrEmpty(Notiz) Then Notiz = String.Empty
        ' An empty period becomes the abbreviated month name and four-digit year of the chosen
        ' date, formatted by the current culture.
        If String.IsNullOrEmpty(Zeitraum) Then Zeitraum = Now.ToString("MMM yyyy")

        With _SheetView.PrintInfo
            If .Header = Nothing Then .Header = String.Empty
            If .Footer = Nothing Then .Footer = String.Empty

            ' The original text is saved before any replacement so FormClosing can restore the raw
            ' placeholders.
            _strOldHeader = .Header
            _strOldFooter = .Footer

            .Header = .Header.Replace("%Titel%", Titel)
            .Header = .Header.Replace("%Name%", Notiz)
            .Header = .Header.Replace("%Zeitraum%", Zeitraum)
            .Header = .Header.Replace("%Tagesdatum%", Now.ToShortDateString)
            ' DayOfWeek.ToString gives the enum member name, not a culture-formatted weekday.
            .Header = .Header.Replace("%Wochentag%", Now.DayOfWeek.ToString)

            Dim versionParts() As String = Application.ProductVersion.Split("."c)
            ReDim Preserve versionParts(versionParts.Length - 2)
            .Footer = Replace(.Footer, "%ProgName_ProgVersion%", String.Format("{0}, Version {1}", My.Application.Info.AssemblyName, Join(versionParts, ".")))
        End With

        cboStartColumn.Items.Clear()
        cboEndColumn.Items.Clear()

        With _SheetView
            ' HeaderRow -1 means there is no header row to name the columns, so the combo boxes
            ' stay empty and disabled.
            If HeaderRow > -1 Then
                For i As Integer = 0 To .ColumnCount - 1
                    Dim t As String = .ColumnHeader.Cells(HeaderRow, i).Text
                    ' Each column gets an entry even without a title, so a combo index always
                    ' equals the column index that the print button uses as ColStart and ColEnd.
                    If t = String.Empty Then t = "Kein Spaltentitel"
                    cboStartColumn.Items.Add(t)
                    cboEndColumn.Items.Add(t)
                Next i
                cboStartColumn.SelectedIndex = 0
                ' With a header row the sheet needs at least one column, since selecting index 0
                ' of an empty list throws.
                cboEndColumn.SelectedIndex = .ColumnCount - 1
            End If
            cboStartColumn.Enabled = Not HeaderRow = -1
            cboEndColumn.Enabled = Not HeaderRow = -1
        End With

        ' The print button turns on preview only for index 0, so index 1 preselects printing.
        cboZiel.SelectedIndex = 1

        ' Combo order is Auto, Portrait, Landscape; the print button casts the index straight back
        ' to PrintOrientation, so this order is tied to the enum's numeric values.
        Select Case _SheetView.PrintInfo.Orientation
            Case FarPoint.Win.Spread.PrintOrientation.Auto
                cboOrientation.SelectedIndex = 0
            Case FarPoint.Win.Spread.PrintOrientation.Landscape
                cboOrientation.SelectedIndex = 2
            Case FarPoint.Win.Spread.PrintOrientation.Portrait
                cboOrientation.SelectedIndex = 1
            Case Else
                cboOrientation.SelectedIndex = 0
        End Select

        Title = Titel
        lblFolder.Text = _exportFolder
    End Sub

    ''' <summary>
    ''' Fills the company placeholders %Fa_Firma%, %Fa_Name%, %Fa_Straße% and %Fa_PLZ-Ort% instead
    ''' of %Name%. The optional default date of midnight equals the default Date and so also means
    ''' today.
    ''' </summary>
    Public Sub Init(FpSpread As FarPoint.Win.Spread.FpSpread, HeaderRow As Integer, SheetView As FarPoint.Win.Spread.SheetView, Titel As String, Optional Now As Date = #12:00:00 AM#, Optional Zeitraum As String = Nothing, Optional Firma As String = Nothing, Optional Name As String = Nothing, Optional Straße As String = Nothing, Optional PLZOrt As String = Nothing)
        _FpSpread = FpSpread
        _SheetView = SheetView
        If Now = Nothing Then Now = Date.Now.Date
        If String.IsNullOrEmpty(Titel) Then Titel = String.Empty
        If String.IsNullOrEmpty(Firma) Then Firma = String.Empty
        If String.IsNullOrEmpty(Name) Then Name = String.Empty
        If String.IsNullOrEmpty(Straße) Then Straße = String.Empty
        If String.IsNullOrEmpty(PLZOrt) Then PLZOrt = String.Empty
        If String.IsNullOrEmpty(Zeitraum) Then Zeitraum = Now.ToString("MMM yyyy")

        With _SheetView.PrintInfo
            If .Header = Nothing Then .Header = String.Empty
            If .Footer = Nothing Then .Footer = String.Empty
            _strOldHeader = .Header
            _strOldFooter = .Footer

            .Header = .Header.Replace("%Titel%", Titel)
            .Header = .Header.Replace("%Fa_Firma%", Firma)
            .Header = .Header.Replace("%Fa_Name%", Name)
            .Header = .Header.Replace("%Fa_Straße%", Straße)
            .Header = .Header.Replace("%Fa_PLZ-Ort%", PLZOrt)
            .Header = .Header.Replace("%Zeitraum%", Zeitraum)
            .Header = .Header.Replace("%Tagesdatum%", Now.ToShortDateString)
            .Header = .Header.Replace("%Wochentag%", Now.DayOfWeek.ToString)

            Dim versionParts() As String = Application.ProductVersion.Split("."c)
            ReDim Preserve versionParts(versionParts.Length - 2)
            .Footer = .Footer.Replace("%ProgName_ProgVersion%", My.Application.Info.AssemblyName + ", Version " + String.Join("."c, versionParts))
        End With

        cboStartColumn.Items.Clear()
        cboEndColumn.Items.Clear()

        With _SheetView
            If HeaderRow > -1 Then
                For i As Integer = 0 To .ColumnCount - 1
                    Dim t As String = .ColumnHeader.Cells(HeaderRow, i).Text
                    If t = String.Empty Then t = "Kein Spaltentitel"
                    cboStartColumn.Items.Add(t)
                    cboEndColumn.Items.Add(t)
                Next i
                cboStartColumn.SelectedIndex = 0
                cboEndColumn.SelectedIndex = .ColumnCount - 1
            End If
            cboStartColumn.Enabled = Not HeaderRow = -1
            cboEndColumn.Enabled = Not HeaderRow = -1
        End With

        cboZiel.SelectedIndex = 1

        Select Case _SheetView.PrintInfo.Orientation
            Case FarPoint.Win.Spread.PrintOrientation.Auto
                cboOrientation.SelectedIndex = 0
            Case FarPoint.Win.Spread.PrintOrientation.Landscape
                cboOrientation.SelectedIndex = 2
            Case FarPoint.Win.Spread.PrintOrientation.Portrait
                cboOrientation.SelectedIndex = 1
            Case Else
                cboOrientation.SelectedIndex = 0
        End Select

        Title = Titel
        lblFolder.Text = _exportFolder
    End Sub

    Private Sub btnDrucken_Click(sender As System.Object, e As System.EventArgs) Handles btnDrucken.Click

        ' Saved so the frozen column count can be restored after printing.
        Dim lngFrozenColumnCount As Integer = _SheetView.FrozenColumnCount
        Dim rules As New FarPoint.Win.Spread.SmartPrintRulesCollection

        ' Landscape and Auto both get a landscape rule; Portrait gets none.
        If cboOrientation.SelectedIndex = 2 Then
            rules.Add(New FarPoint.Win.Spread.LandscapeRule(FarPoint.Win.Spread.ResetOption.None))
        End If

        If cboOrientation.SelectedIndex = 0 Then
            rules.Add(New FarPoint.Win.Spread.LandscapeRule(FarPoint.Win.Spread.ResetOption.None))
        End If

        ' Lets smart print try scale factors from 1.0 down to 0.4 in steps of 0.05.
        rules.Add(New FarPoint.Win.Spread.ScaleRule(FarPoint.Win.Spread.ResetOption.All, 1.0F, 0.4F, 0.05F))

        With _SheetView.PrintInfo
            .PrintType = FarPoint.Win.Spread.PrintType.CellRange
            .ZoomFactor = 1.0F

            .ColStart = cboStartColumn.SelectedIndex
            ' Frozen columns are cleared when the range does not start at the first column; the
            ' count saved above is restored after PrintSheet.
            If .ColStart > 0 Then
                _SheetView.FrozenColumnCount = 0
            End If
            .ColEnd = cboEndColumn.SelectedIndex
            .RowStart = 0
            .RowEnd = _SheetView.RowCount - 1

            'Drucker
            .ShowColor = chkInFarbeDrucken.Checked
            .UseMax = chkOnlyData.Checked

            .Preview = (cboZiel.SelectedIndex = 0)

            Using g As Drawing.Graphics = CreateGraphics()
                ' Each spinner value is read as millimetres: divide by 10 for centimetres, by 2.54
                ' for inches, then multiply by the form's DPI. For example, 20 at 96 DPI gives 2
                ' cm, 0.787 in, 75.6, and CInt rounds to 76.
                Dim Links As Integer = CInt(Convert.ToDouble((numLinks.Value / 10)) / 2.54 * g.DpiX)
                Dim Oben As Integer = CInt(Convert.ToDouble((numOben.Value / 10)) / 2.54 * g.DpiY)
                Dim Rechts As Integer = CInt(Convert.ToDouble((numRechts.Value / 10)) / 2.54 * g.DpiX)
                Dim Unten As Integer = CInt(Convert.ToDouble((numUnten.Value / 10)) / 2.54 * g.DpiY)
                Dim Kopf As Integer = CInt(Convert.ToDouble((numKopf.Value / 10)) / 2.54 * g.DpiY)
                Dim Fuss As Integer = CInt(Convert.ToDouble((numFuß.Value / 10)) / 2.54 * g.DpiY)
                .Margin = New FarPoint.Win.Spread.PrintMargin(Links, Oben, Rechts, Unten, Kopf, Fuss)
            End Using

            ' Only direct printing sets ShowPrintDialog; a preview leaves it as it was.
            If Not .Preview Then .ShowPrintDialog = True
            ' With smart print the rules choose orientation and scale. Without it, the combo index
            ' becomes the orientation and the zoom spinner is a percentage, so 75 gives 0.75.
            If SmartPrint Then
                .SmartPrintRules = rules
                .UseSmartPrint = SmartPrint
            Else
                .UseSmartPrint = False
                .Orientation = CType(cboOrientation.SelectedIndex, FarPoint.Win.Spread.PrintOrientation)
                .ZoomFactor = Convert.ToSingle(nudZoom.Value / 100)
            End If

        End With

        'Open the sheet print dialog
        _FpSpread.PrintSheet(_SheetView)
        ' Runs after PrintSheet returns, so the sheet keeps its frozen columns after printing or
        ' preview.
        _SheetView.FrozenColumnCount = lngFrozenColumnCount
    End Sub

    Private Sub btnExcelExportLocation_Click(sender As Object, e As System.EventArgs) Handles btnExcelExportLocation.Click
        With FolderBrowserDialog
            ' The browser always opens at the constructor's folder, not at the last folder chosen.
            .SelectedPath = _exportFolder
            .ShowNewFolderButton = True
            If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                lblFolder.Text = .SelectedPath
            End If
        End With
    End Sub

    Private Sub btnExcelExport_Click(sender As Object, e As System.EventArgs) Handles btnExcelExport.Click
        ' An empty file name exits without any message.
        If Not txtName.Text = "" Then

            ' Appends ".XLS" unless the name already ends with it in any case: "report" becomes
            ' "report.XLS", while "report.xls" stays as it is. txtName is updated so both later
            ' CombinePath calls build the same path.
            If Not Microsoft.VisualBasic.Right(txtName.Text, 4).ToUpper = ".XLS" Then
                txtName.Text = txtName.Text & ".XLS"
            End If

            ' Saves the whole spread to the folder shown in lblFolder; the column range from the
            ' print tab does not apply here.
            If _FpSpread.SaveExcel(My.Computer.FileSystem.CombinePath(lblFolder.Text, txtName.Text), CType(6, FarPoint.Excel.ExcelSaveFlags)) = True Then
                If MessageBox.Show("Die Datei wurde erfolgreich gespeichert!" & Environment.NewLine &
                               "Soll sie jetzt geöffnet werden?", My.Application.Info.AssemblyName, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) =
                               Windows.Forms.DialogResult.Yes Then
                    ' The path is wrapped in quotes so that spaces in folder or file names reach
                    ' explorer as one argument.
                    Shell("explorer.exe """ & My.Computer.FileSystem.CombinePath(lblFolder.Text, txtName.Text) & """", AppWinStyle.NormalFocus)
                End If
            Else
                MessageBox.Show("Die Datei konnte nicht gespeichert werden!", My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

        End If

    End Sub

    Private Sub chkSmartprint_CheckedChanged(sender As Object, e As System.EventArgs) Handles chkSmartprint.CheckedChanged
        ' Panel1 is enabled only while smart print is off.
        Panel1.Enabled = Not chkSmartprint.Checked
    End Sub

    Private Sub FSpreadOutput_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Puts back the header and footer saved by Init so the placeholders stay in the sheet.
        ' _SheetView is only set by Init.
        With _SheetView.PrintInfo
            .Header = _strOldHeader
            .Footer = _strOldFooter
        End With
    End Sub

End Class
