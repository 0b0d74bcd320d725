''' <summary>
''' A data-entry dialog for one customer record, holding company and address data, contact details,
''' a note and two time ranges. Every public property reads or writes its editor control directly,
''' so the controls are the only storage. The caller is expected to assign the properties first and
''' then call Init. After that, any edit enables the save button, and the close handler treats an
''' enabled save button as unsaved changes. Both buttons hide the form instead of closing it, and
''' the caller reads DialogResult and then the properties.
''' </summary>
Public Class FKundendaten

    ''' <summary>
    ''' Starts True so that the TextChanged and ValueChanged events raised while the caller assigns
    ''' properties do not enable btnSave. Only Init clears it, and nothing sets it back.
    ''' </summary>
    Dim FillMode As Boolean = True

    ''' <summary>
    ''' Call this after filling the properties. Any assignment made later, from code or by the user,
    ''' enables btnSave.
    ''' </summary>
    Public Sub Init()
        FillMode = False
    End Sub

    ''' <summary>
    ''' The text properties have no backing fields. Reading returns the current control text and
    ''' writing raises TextChanged, which enables btnSave once Init has run.
    ''' </summary>
    Public Property Firma As String
        Get
            Return txtFirma.Text
        End Get
        Set(value As String)
            txtFirma.Text = value
        End Set
    End Property

    Public Property Straße As String
        Get
            Return txtStraße.Text
        End Get
        Set(value As String)
            txtStraße.Text = value
        End Set
    End Property

    Public Property PLZ As String
        Get
            Return txtPLZ.Text
        End Get
        Set(value As String)
            txtPLZ.Text = value
        End Set
    End Property

    Public Property Ort As String
        Get
            Return txtOrt.Text
        End Get
        Set(value As String)
            txtOrt.Text = value
        End Set
    End Property

    Public Property Kundennummer As String
        Get
            Return txtKundennummer.Text
        End Get
        Set(value As String)
            txtKundennummer.Text = value
        End Set
    End Property

    Public Property Servicevertragsnummer As String
        Get
            Return txtServicevertragsnummer.Text
        End Get
        Set(value As String)
            txtServicevertragsnummer.Text = value
        End Set
    End Property

    Public Property Ansprechpartner As String
        Get
            Return txtAnsprechpartner.Text
        End Get
        Set(value As String)
            txtAnsprechpartner.Text = value
        End Set
    End Property

    Public Property Email As String
        Get
            Return txtEmail.Text
        End Get
        Set(value As String)
            txtEmail.Text = value
        End Set
    End Property

    Public Property Fax As String
        Get
            Return txtFax.Text
        End Get
        Set(value As String)
            txtFax.Text = value
        End Set
    End Property

    Public Property Telefon1 As String
        Get
            Return txtTelefon1.Text
        End Get
        Set(value As String)
            txtTelefon1.Text = value
        End Set
    End Property

    Public Property Telefon2 As String
        Get
            Return txtTelefon2.Text
        End Get
        Set(value As String)
            txtTelefon2.Text = value
        End Set
    End Property

    Public Property Notiz As String
        Get
            Return txtNotiz.Text
        End Get
        Set(value As String)
            txtNotiz.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Only the time of day is stored in the picker. The getter drops the date, so a TimeSpan of
    ''' one day or more loses its whole days when it is read back.
    ''' </summary>
    Public Property Von1 As TimeSpan
        Get
            Return dtpVon1.Value.TimeOfDay
        End Get
        Set(value As TimeSpan)
            With dtpVon1
                ' The range is widened before Value is assigned so that bounds set elsewhere
                ' cannot make the assignment throw.
                .MinDate = DateTimePicker.MinimumDateTime
                .MaxDate = DateTimePicker.MaximumDateTime
                ' New Date(ticks) lies in year 1, which is before DateTimePicker.MinimumDateTime,
                ' so 1900 years are added. For example, 08:30 becomes 1901-01-01 08:30 and the
                ' getter returns 08:30, while 1.02:00 becomes 1901-01-02 02:00 and reads back as
                ' 02:00. A negative TimeSpan throws in the Date constructor.
                .Value = New Date(value.Ticks).AddYears(1900)
            End With
        End Set
    End Property

    ''' <summary>
    ''' Same conversion and range widening as Von1, for the first picker of the second range.
    ''' </summary>
    Public Property Von2 As TimeSpan
        Get
            Return dtpVon2.Value.TimeOfDay
        End Get
        Set(value As TimeSpan)
            With dtpVon2
                .MinDate = DateTimePicker.MinimumDateTime
                .MaxDate = DateTimePicker.MaximumDateTime
                .Value = New Date(value.Ticks).AddYears(1900)
            End With
        End Set
    End Property

    ''' <summary>
    ''' Same conversion and range widening as Von1, for the end of the first range.
    ''' </summary>
    Public Property Bis1 As TimeSpan
        Get
            Return dtpBis1.Value.TimeOfDay
        End Get
        Set(value As TimeSpan)
            With dtpBis1
                .MinDate = DateTimePicker.MinimumDateTime
                .MaxDate = DateTimePicker.MaximumDateTime
                .Value = New Date(value.Ticks).AddYears(1900)
            End With
        End Set
    End Property

    ''' <summary>
    ''' Same conversion and range widening as Von1, for the end of the second range.
    ''' </summary>
    Public Property Bis2 As TimeSpan
        Get
            Return dtpBis2.Value.TimeOfDay
        End Get
        Set(value As TimeSpan)
            With dtpBis2
                .MinDate = DateTimePicker.MinimumDateTime
                .MaxDate = DateTimePicker.MaximumDateTime
                .Value = New Date(value.Ticks).AddYears(1900)
            End With
        End Set
    End Property

    ''' <summary>
    ''' Each change handler only enables btnSave. None of them disables it again, so editing a field
    ''' back to its old value still counts as a change.
    ''' </summary>
    Private Sub txtFirma_TextChanged(sender As Object, e As EventArgs) Handles txtFirma.TextChanged
        If Not FillMode Then btnSave.Enabled = True
    End Sub

    Private Sub txtStraße_TextChanged(sender As Object, e As EventArgs) Handles txtStraße.TextChanged
        If Not FillMode Then btnSave.Enabled = True
    End Sub

    Private Sub txtPLZ_TextChanged(sender As Object, e As EventArgs) Handles txtPLZ.TextChanged
        If Not FillMode Then btnSave.Enabled = True
    End Sub

    Private Sub txtOrt_TextChanged(sender As Object, e As EventArgs) Handles txtOrt.TextChanged
        If Not FillMode Then btnSave.Enabled = True
    End Sub

    Private Sub txtKundennummer_TextChanged(sender As Object, e As EventArgs) Handles txtKundennummer.TextChanged
        If Not FillMode Then btnSave.Enabled = True
    End Sub

    Private Sub txtServicevertragsnummer_TextChanged(sender As Object, e As EventArgs) Handles txtServicevertragsnummer.TextChanged
        If Not FillMode Then btnSave.Enabled = True
    End Sub

    Private Sub txtAnsprechpartner_TextChanged(sender As Object, e As EventArgs) Handles txtAnsprechpartner.TextChanged
        If Not FillMode Then btnSave.Enabled = True
    End Sub

    Private Sub txtEmail_TextChanged(sender As Object, e As EventArgs) Handles txtEmail.TextChanged
        If Not FillMode Then btnSave.Enabled = True
    End Sub

    Private Sub txtFax_TextChanged(sender As Object, e As EventArgs) Handles txtFax.TextChanged
        If Not FillMode Then btnSave.Enabled = True
    End Sub

    Private Sub txtTelefon1_TextChanged(sender As Object, e As EventArgs) Handles txtTelefon1.TextChanged
        If Not FillMode Then btnSave.Enabled = True
    End Sub

    Private Sub txtTelefon2_TextChanged(sender As Object, e As EventArgs) Handles txtTelefon2.TextChanged
        If Not FillMode Then btnSave.Enabled = True
    End Sub

    Private Sub txtNotiz_TextChanged(sender As Object, e As EventArgs) Handles txtNotiz.TextChanged
        If Not FillMode Then btnSave.Enabled = True
    End Sub

    ''' <summary>
    ''' The picker handlers follow the same rule, so assigning Von1 to Bis2 after Init also marks
    ''' the record as changed.
    ''' </summary>
    Private Sub dtpVon1_ValueChanged(sender As Object, e As EventArgs) Handles dtpVon1.ValueChanged
        If Not FillMode Then btnSave.Enabled = True
    End Sub

    Private Sub dtpBis1_ValueChanged(sender As Object, e As EventArgs) Handles dtpBis1.ValueChanged
        If Not FillMode Then btnSave.Enabled = True
    End Sub

    Private Sub dtpVon2_ValueChanged(sender As Object, e As EventArgs) Handles dtpVon2.ValueChanged
        If Not FillMode Then btnSave.Enabled = True
    End Sub

    Private Sub dtpBis2_ValueChanged(sender As Object, e As EventArgs) Handles dtpBis2.ValueChanged
        If Not FillMode Then btnSave.Enabled = True
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        ' Set first so that closing without changes, or answering No, reports No to the caller.
        DialogResult = DialogResult.No
        If btnSave.Enabled Then
            ' Button3 is Cancel, so pressing Enter on the prompt does neither save nor discard.
            Dim r As DialogResult = MessageBox.Show("Die Daten wurden verändert. Sollen die Änderungen gespeichert werden?", My.Application.Info.AssemblyName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button3)
            ' Yes does not run the required-field checks in btnSave_Click. An incomplete record
            ' can therefore come back with OK.
            If r = DialogResult.Yes Then
                DialogResult = DialogResult.OK
            ElseIf r = DialogResult.Cancel Then
                ' Returns before Hide and leaves DialogResult as No.
                Exit Sub
            End If
        End If
        ' Hide keeps the instance and its controls, so the caller can still read the properties
        ' afterwards.
        Me.Hide()
    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        ' The required fields are checked in this order, and the first empty one gets focus. The
        ' check compares with an empty string, so text made only of spaces passes.
        If Firma = String.Empty Then
            MessageBox.Show("Alle Pflichtfelder müssen ausgefüllt sein!", My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtFirma.Focus()
            Exit Sub
        End If
        If Ansprechpartner = String.Empty Then
            MessageBox.Show("Alle Pflichtfelder müssen ausgefüllt sein!", My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtAnsprechpartner.Focus()
            Exit Sub
        End If
        If Email = String.Empty Then
            MessageBox.Show("Alle Pflichtfelder müssen ausgefüllt sein!", My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtEmail.Focus()
            Exit Sub
        End If
        If Telefon1 = String.Empty Then
            MessageBox.Show("Alle Pflichtfelder müssen ausgefüllt sein!", My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtTelefon1.Focus()
            Exit Sub
        End If

        ' Only reached when all four required fields are non-empty. btnSave stays enabled, so a
        ' later close on the same instance would ask again.
        DialogResult = DialogResult.OK
        Me.Hide()
    End Sub
End Class
