' Shows the licensing state of the running program in a read-only spreadsheet dialog and offers a
' few license maintenance actions. ShowStatus fills grid rows 0–8 with module entries and rows
' 9–17 with limit entries from Protection.w, hides invisible rows, and shrinks the form by one row
' height per row it leaves out of its count. It also fills the dongle, customer number, date and
' update-status labels. Load runs ShowStatus once, and Timer1 repeats it on every tick, so the
' view follows later changes in Protection.w.
#Region "OptionsDeklarationen"
Option Explicit On
Option Strict On
Option Infer Off
#End Region


Imports Lorvator.WinDevCommon
Imports Lorvator.WinDevCommon.StringTools
Imports FarPoint.Win.Spread.CellType
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.Model
Imports System.Drawing
Imports WinDevCommon
Imports Lorvator.IO.SpecialFolders
Imports Lorvator.WinDevCommon.MessageBoxTools
Imports FarPointHelpers.SpreadTools


Public Class FProtectionInfo

#Region "Enums"

    ''' <summary>
    ''' Grid row indexes, which are 0-based, while Protection.w.Modul and Grenze take 1-based
    ''' numbers; Modul1 is row 0 and Grenze1 is row 9.
    ''' </summary>
    Private Enum ERows
        Modul1 = 0
        Modul2 = 1
        Modul3 = 2
        Modul4 = 3
        Modul5 = 4
        Modul6 = 5
        Modul7 = 6
        Modul8 = 7
        Modul9 = 8

        Grenze1 = 9
        Grenze2 = 10
        Grenze3 = 11
        Grenze4 = 12
        Grenze5 = 13
        Grenze6 = 14
        Grenze7 = 15
        Grenze8 = 16
        Grenze9 = 17
    End Enum

    ''' <summary>
    ''' Column indexes of sprInfo_Sheet1 used by SetValue.
    ''' </summary>
    Private Enum EColumns
        ModulGrenze = 0
        Beschreibung = 1
        Wert = 2
        Funktion = 3
    End Enum

#End Region

    ''' <summary>
    ''' Handed to Protection.RestoreFromPath when the restore button is clicked.
    ''' </summary>
    Private _settingsProvider As IProtectionSettingsProvider

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub FProtectionInfo_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        lblProgramm.Text = My.Application.Info.AssemblyName

        ShowStatus()
    End Sub

    Private Sub ShowStatus()
        ' Gehe Modul 1-9 durch
        Dim lzWert As Lizenzeintrag
        Dim iModul As Integer = 1
        Dim iSichtbar As Integer
        ' i walks grid rows 0–8 while iModul walks entry numbers 1–9 in step, so row i shows
        ' module i+1.
        For i As Integer = ERows.Modul1 To ERows.Modul9
            lzWert = Protection.w.Modul(iModul)

            SetValue(sprInfo_Sheet1, i, EColumns.Beschreibung, lzWert.Beschreibung)
            SetValue(sprInfo_Sheet1, i, EColumns.Wert, lzWert.Wert)
            SetValue(sprInfo_Sheet1, i, EColumns.Funktion, lzWert.Funktion)

            ' iSichtbar starts at 0 and keeps counting through both loops, so after the second
            ' loop it holds the visible rows out of all 18.
            If lzWert.IstSichtbar = True Then
                iSichtbar = iSichtbar + 1
            End If
            sprInfo_Sheet1.Rows(i).Visible = lzWert.IstSichtbar

            iModul = iModul + 1
        Next i

        ' Die Grenzen ...
        Dim iGrenze As Integer = 1
        ' Gehe Grenze 1-9 durch
        For i As Integer = ERows.Grenze1 To ERows.Grenze9
            lzWert = Protection.w.Grenze(iGrenze)

            SetValue(sprInfo_Sheet1, i, EColumns.Beschreibung, lzWert.Beschreibung)
            SetValue(sprInfo_Sheet1, i, EColumns.Wert, lzWert.Wert)
            SetValue(sprInfo_Sheet1, i, EColumns.Funktion, lzWert.Funktion)

            If lzWert.IstSichtbar = True Then
                iSichtbar = iSichtbar + 1
            End If
            sprInfo_Sheet1.Rows(i).Visible = lzWert.IstSichtbar

            iGrenze = iGrenze + 1
        Next i

        ' Subtracts one row height for each row below Grenze9 (17) not counted as visible; with 10
        ' visible rows and 20-pixel rows the form is MaximumSize.Height − 7 × 20 =
        ' MaximumSize.Height − 140.
        Me.Height = Me.MaximumSize.Height - CInt(((ERows.Grenze9 - iSichtbar) * (sprInfo_Sheet1.Rows(0).Height)))

        ' Informationen
        lbldongle.Text = Protection.w.SerialText.ToString
        lblkdnr.Text = Protection.w.Kundennummer.ToString
        lblLizenzDatum.Text = String.Format("Datum: {0}", Protection.w.LizenzDBDatum)
        lblUpdateStatus.Text = String.Format("Update-Status: {0}", Protection.w.LizenzUpdateStatusToString())
    End Sub

#Region "Eigenschaften"

    ''' <summary>
    ''' Indexes outside 0–9 are silently ignored; valid ones write the text into the ModulGrenze
    ''' column of the active sheet at row intIndex.
    ''' </summary>
    Public Sub SetBemerkungGrenze(ByVal intIndex As Integer, ByVal strBemerkung As String)
        If intIndex < 0 Or intIndex > 9 Then Exit Sub

        SetValue(sprInfo.ActiveSheet, intIndex, EColumns.ModulGrenze, strBemerkung)
    End Sub

    ''' <summary>
    ''' A Nothing or empty array does nothing; at most the first ten elements are used because
    ''' Math.Min caps the last index at 9, e.g. a 12-element array writes rows 0–9 only.
    ''' </summary>
    Public WriteOnly Property BemerkungenGrenzen As String()
        Set(ByVal Value As String())
            If Not Value Is Nothing Then
                If Value.Length <= 0 Then Exit Property
                For i As Integer = 0 To Math.Min(Value.Length - 1, 9)
                    SetBemerkungGrenze(i, Value(i))
                Next i
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same 0–9 range check as SetBemerkungGrenze, but the text goes into the Wert column of row
    ''' intIndex.
    ''' </summary>
    Public Sub SetBemerkungModul(ByVal intIndex As Integer, ByVal strBemerkung As String)
        If intIndex < 0 Or intIndex > 9 Then Exit Sub

        SetValue(sprInfo.ActiveSheet, intIndex, EColumns.Wert, strBemerkung)
    End Sub

    ''' <summary>
    ''' Nothing or empty arrays are ignored; at most ten elements are passed to SetBemerkungModul.
    ''' </summary>
    Public WriteOnly Property BemerkungenModule As String()
        Set(ByVal Value As String())
            If Not Value Is Nothing Then
                If Value.Length <= 0 Then Exit Property
                For i As Integer = 0 To Math.Min(Value.Length - 1, 9)
                    SetBemerkungModul(i, Value(i))
                Next i
            End If
        End Set
    End Property
#End Region

    Public Sub New()
        ' Dieser Aufruf ist erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

        SetCursor(sprInfo, Cursors.Default)
    End Sub

    ''' <summary>
    ''' Restore source lies under Program Files and the target in the user's Temp folder; the
    ''' Boolean result only chooses between the success message asking for a restart and the error
    ''' message.
    ''' </summary>
    Private Sub btnKopieren_Click(sender As Object, e As EventArgs) Handles btnKopieren.Click
        Dim strQuelle As String = My.Computer.FileSystem.CombinePath(My.Computer.FileSystem.SpecialDirectories.ProgramFiles, "Lorvator\GLSysUse.Liz")
        Dim strZiel As String = My.Computer.FileSystem.CombinePath(My.Computer.FileSystem.SpecialDirectories.Temp, "GLSysUse.Liz")
        If Protection.RestoreFromPath(strQuelle, strZiel, Me._settingsProvider) Then
            MessageBox.Show("Das Wiederherstellen der Systemdatei hat funktioniert. Starten Sie jetzt das Programm neu.", My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            MessageBox.Show("Das Wiederherstellen der Systemdatei ist fehlgeschlagen.", My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    ''' <summary>
    ''' Re-running ShowStatus on each tick rewrites all grid cells, row visibility, form height and
    ''' labels.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ShowStatus()
    End Sub

    Private Sub btnManuellesUpdate_Click(sender As Object, e As EventArgs) Handles btnManuellesUpdate.Click
        ' lblUpdateStatus is passed so the manual update can report its progress on the dialog
        ' itself.
        Protection.w.ManualLizenzUpdate(False, False, True, Me.lblUpdateStatus, Nothing)
    End Sub

    Private Sub lnkSpeicherort_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkSpeicherort.LinkClicked
        ' Points at the license file under the common application data folder, not the Program
        ' Files copy used for restoring.
        Dim strDatei As String = My.Computer.FileSystem.CombinePath(CommonFolders.CommonAppDataPath, "Lorvator\GLSysUse.liz")

        Try
            ' The /select switch opens Explorer with the file highlighted; Shell with Wait False
            ' returns immediately, and any launch exception is shown in full to the user.
            Shell("explorer.exe /e, /select,  " & strDatei, AppWinStyle.NormalFocus, False, -1)
        Catch ex As Exception
            MessageBox.Show(ex.ToString, My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
End Class
