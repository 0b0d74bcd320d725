Imports System.Data.OleDb

Namespace PelmeDorDBDataSetTableAdapters
    ''' <summary>
    ''' The adapter that Insert writes through: one row into the table Aktivierungen of the
    ''' licence file, every value a parameter, in the order of Insert's arguments.
    ''' </summary>
    Partial Public Class AktivierungenTableAdapter
        ''' <summary>
        ''' Built once, on the first read of Adapter, and kept for the adapter's lifetime.
        ''' </summary>
        Private _adapter As OleDbDataAdapter

        ''' <summary>The licence file; by default that of the running protection.</summary>
        Public Property Connection As OleDbConnection

        ''' <summary>
        ''' The first read builds the insert command from Connection as it is at that moment. A
        ''' Connection assigned later does not reach the command that was already built.
        ''' </summary>
        Protected Friend ReadOnly Property Adapter As OleDbDataAdapter
            Get
                If _adapter Is Nothing Then InitAdapter()
                Return _adapter
            End Get
        End Property

        Private Sub InitAdapter()
            ' Connection is filled here only when no caller has set it. A caller can therefore
            ' point the adapter at another file by assigning Connection before the first use of
            ' Adapter. With no running protection, the connection string passed is Nothing.
            If Connection Is Nothing Then Connection = New OleDbConnection(Protection.w?.LizenzDBConnectionString)
            ' Column names in the order their values are bound. Insert's arguments must follow
            ' this same order.
            Dim columns As String() = {"Erstellt", "KD", "ProgID", "Ver", "Netz", "DongleNr", "Check", "NC_Erstellt", _
                "NC_Code", "NC_eMail", "NC_Fax", "NC_Tele", "NC_Ansprechpartner", "NC_Ersteller", _
                "AC_Erstellt", "AC_Ablauf", "AC_Code", "AC_Notiz", "AC_Ersteller", "AC_gesendet", _
                "Activ", "Grenze01", "Grenze01_Text", "Grenze02", "Grenze02_Text", "Grenze03", _
                "Grenze03_Text", "Grenze04", "Grenze04_Text", "Grenze05", "Grenze05_Text", _
                "Grenze06", "Grenze06_Text", "Grenze07", "Grenze07_Text", "Grenze08", _
                "Grenze08_Text", "Grenze09", "Grenze09_Text", "Modul01", "Modul01_Text", _
                "Modul02", "Modul02_Text", "Modul03", "Modul03_Text", "Modul04", "Modul04_Text", _
                "Modul05", "Modul05_Text", "Modul06", "Modul06_Text", "Modul07", "Modul07_Text", _
                "Modul08", "Modul08_Text", "Modul09", "Modul09_Text"}
            ' One OleDb type per column, matched by position, so columns(i) takes types(i). Both
            ' arrays have 57 entries. A column that is added or moved must be added or moved in
            ' both arrays.
            Dim types As OleDbType() = {OleDbType.Integer, OleDbType.Integer, OleDbType.Integer, OleDbType.Integer, _
                OleDbType.Integer, OleDbType.VarWChar, OleDbType.Integer, OleDbType.Date, _
                OleDbType.VarWChar, OleDbType.VarWChar, OleDbType.VarWChar, OleDbType.VarWChar, _
                OleDbType.VarWChar, OleDbType.VarWChar, OleDbType.Date, OleDbType.Date, _
                OleDbType.VarWChar, OleDbType.VarWChar, OleDbType.VarWChar, OleDbType.Date, _
                OleDbType.Boolean, OleDbType.Integer, OleDbType.VarWChar, OleDbType.Integer, _
                OleDbType.VarWChar, OleDbType.Integer, OleDbType.VarWChar, OleDbType.Integer, _
                OleDbType.VarWChar, OleDbType.Integer, OleDbType.VarWChar, OleDbType.Integer, _
                OleDbType.VarWChar, OleDbType.Integer, OleDbType.VarWChar, OleDbType.Integer, _
                OleDbType.VarWChar, OleDbType.Integer, OleDbType.VarWChar, OleDbType.Integer, _
                OleDbType.VarWChar, OleDbType.Integer, OleDbType.VarWChar, OleDbType.Integer, _
                OleDbType.VarWChar, OleDbType.Integer, OleDbType.VarWChar, OleDbType.Integer, _
                OleDbType.VarWChar, OleDbType.Integer, OleDbType.VarWChar, OleDbType.Integer, _
                OleDbType.VarWChar, OleDbType.Integer, OleDbType.VarWChar, OleDbType.Integer, _
                OleDbType.VarWChar}
            ' OleDb binds ? placeholders by position, not by name. The statement therefore lists
            ' every column in brackets and one ? per column, e.g. INSERT INTO Aktivierungen
            ' ([Erstellt], [KD], ...) VALUES (?, ?, ...).
            Dim insert As New OleDbCommand($"INSERT INTO Aktivierungen ([{String.Join("], [", columns)}]) VALUES ({String.Join(", ", columns.Select(Function(c) "?"))})", Connection)
            For i As Integer = 0 To columns.Length - 1
                ' Parameters are added in column order, which is the order in which the ? marks
                ' are filled. The column name only labels the parameter.
                insert.Parameters.Add(New OleDbParameter(columns(i), types(i)))
            Next
            ' Only InsertCommand is set, so the adapter has no select, update or delete command.
            _adapter = New OleDbDataAdapter With {.InsertCommand = insert}
        End Sub
    End Class
End Namespace
