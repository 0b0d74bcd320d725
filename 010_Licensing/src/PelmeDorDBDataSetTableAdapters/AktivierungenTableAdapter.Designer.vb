Option Strict Off
Option Explicit On

Namespace PelmeDorDBDataSetTableAdapters
    
    Partial Public Class AktivierungenTableAdapter
        Inherits Global.System.ComponentModel.Component
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "15.0.0.0"),  _
         Global.System.ComponentModel.Design.HelpKeywordAttribute("vs.data.TableAdapter"),  _
         Global.System.ComponentModel.DataObjectMethodAttribute(Global.System.ComponentModel.DataObjectMethodType.Insert, true)>  _
        Public Overloads Overridable Function Insert(ByVal Erstellt As Global.System.Nullable(Of Integer), ByVal KD As Global.System.Nullable(Of Integer), ByVal ProgID As Global.System.Nullable(Of Integer), ByVal Ver As Global.System.Nullable(Of Integer), ByVal Netz As Global.System.Nullable(Of Integer), ByVal DongleNr As String, ByVal Check As Global.System.Nullable(Of Integer), ByVal NC_Erstellt As Global.System.Nullable(Of Date), ByVal NC_Code As String, ByVal NC_eMail As String, ByVal NC_Fax As String, ByVal NC_Tele As String, ByVal NC_Ansprechpartner As String, ByVal NC_Ersteller As String, ByVal AC_Erstellt As Global.System.Nullable(Of Date), ByVal AC_Ablauf As Global.System.Nullable(Of Date), ByVal AC_Code As String, ByVal AC_Notiz As String, ByVal AC_Ersteller As String, ByVal AC_gesendet As Global.System.Nullable(Of Date), ByVal Activ As Boolean, ByVal Grenze01 As Global.System.Nullable(Of Integer), ByVal Grenze01_Text As String, ByVal Grenze02 As Global.System.Nullable(Of Integer), ByVal Grenze02_Text As String, ByVal Grenze03 As Global.System.Nullable(Of Integer), ByVal Grenze03_Text As String, ByVal Grenze04 As Global.System.Nullable(Of Integer), ByVal Grenze04_Text As String, ByVal Grenze05 As Global.System.Nullable(Of Integer), ByVal Grenze05_Text As String, ByVal Grenze06 As Global.System.Nullable(Of Integer), ByVal Grenze06_Text As String, ByVal Grenze07 As Global.System.Nullable(Of Integer), ByVal Grenze07_Text As String, ByVal Grenze08 As Global.System.Nullable(Of Integer), ByVal Grenze08_Text As String, ByVal Grenze09 As Global.System.Nullable(Of Integer), ByVal Grenze09_Text As String, ByVal Modul01 As Global.System.Nullable(Of Integer), ByVal Modul01_Text As String, ByVal Modul02 As Global.System.Nullable(Of Integer), ByVal Modul02_Text As String, ByVal Modul03 As Global.System.Nullable(Of Integer), ByVal Modul03_Text As String, ByVal Modul04 As Global.System.Nullable(Of Integer), ByVal Modul04_Text As String, ByVal Modul05 As Global.System.Nullable(Of Integer), ByVal Modul05_Text As String, ByVal Modul06 As Global.System.Nullable(Of Integer), ByVal Modul06_Text As String, ByVal Modul07 As Global.System.Nullable(Of Integer), ByVal Modul07_Text As String, ByVal Modul08 As Global.System.Nullable(Of Integer), ByVal Modul08_Text As String, ByVal Modul09 As Global.System.Nullable(Of Integer), ByVal Modul09_Text As String) As Integer
            If (Erstellt.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(0).Value = CType(Erstellt.Value,Integer)
            Else
                Me.Adapter.InsertCommand.Parameters(0).Value = Global.System.DBNull.Value
            End If
            If (KD.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(1).Value = CType(KD.Value,Integer)
            Else
                Me.Adapter.InsertCommand.Parameters(1).Value = Global.System.DBNull.Value
            End If
            If (ProgID.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(2).Value = CType(ProgID.Value,Integer)
            Else
                Me.Adapter.InsertCommand.Parameters(2).Value = Global.System.DBNull.Value
            End If
            If (Ver.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(3).Value = CType(Ver.Value,Integer)
            Else
                Me.Adapter.InsertCommand.Parameters(3).Value = Global.System.DBNull.Value
            End If
            If (Netz.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(4).Value = CType(Netz.Value,Integer)
            Else
                Me.Adapter.InsertCommand.Parameters(4).Value = Global.System.DBNull.Value
            End If
            If (DongleNr Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(5).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(5).Value = CType(DongleNr,String)
            End If
            If (Check.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(6).Value = CType(Check.Value,Integer)
            Else
                Me.Adapter.InsertCommand.Parameters(6).Value = Global.System.DBNull.Value
            End If
            If (NC_Erstellt.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(7).Value = CType(NC_Erstellt.Value,Date)
            Else
                Me.Adapter.InsertCommand.Parameters(7).Value = Global.System.DBNull.Value
            End If
            If (NC_Code Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(8).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(8).Value = CType(NC_Code,String)
            End If
            If (NC_eMail Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(9).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(9).Value = CType(NC_eMail,String)
            End If
            If (NC_Fax Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(10).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(10).Value = CType(NC_Fax,String)
            End If
            If (NC_Tele Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(11).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(11).Value = CType(NC_Tele,String)
            End If
            If (NC_Ansprechpartner Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(12).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(12).Value = CType(NC_Ansprechpartner,String)
            End If
            If (NC_Ersteller Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(13).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(13).Value = CType(NC_Ersteller,String)
            End If
            If (AC_Erstellt.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(14).Value = CType(AC_Erstellt.Value,Date)
            Else
                Me.Adapter.InsertCommand.Parameters(14).Value = Global.System.DBNull.Value
            End If
            If (AC_Ablauf.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(15).Value = CType(AC_Ablauf.Value,Date)
            Else
                Me.Adapter.InsertCommand.Parameters(15).Value = Global.System.DBNull.Value
            End If
            If (AC_Code Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(16).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(16).Value = CType(AC_Code,String)
            End If
            If (AC_Notiz Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(17).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(17).Value = CType(AC_Notiz,String)
            End If
            If (AC_Ersteller Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(18).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(18).Value = CType(AC_Ersteller,String)
            End If
            If (AC_gesendet.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(19).Value = CType(AC_gesendet.Value,Date)
            Else
                Me.Adapter.InsertCommand.Parameters(19).Value = Global.System.DBNull.Value
            End If
            Me.Adapter.InsertCommand.Parameters(20).Value = CType(Activ,Boolean)
            If (Grenze01.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(21).Value = CType(Grenze01.Value,Integer)
            Else
                Me.Adapter.InsertCommand.Parameters(21).Value = Global.System.DBNull.Value
            End If
            If (Grenze01_Text Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(22).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(22).Value = CType(Grenze01_Text,String)
            End If
            If (Grenze02.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(23).Value = CType(Grenze02.Value,Integer)
            Else
                Me.Adapter.InsertCommand.Parameters(23).Value = Global.System.DBNull.Value
            End If
            If (Grenze02_Text Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(24).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(24).Value = CType(Grenze02_Text,String)
            End If
            If (Grenze03.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(25).Value = CType(Grenze03.Value,Integer)
            Else
                Me.Adapter.InsertCommand.Parameters(25).Value = Global.System.DBNull.Value
            End If
            If (Grenze03_Text Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(26).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(26).Value = CType(Grenze03_Text,String)
            End If
            If (Grenze04.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(27).Value = CType(Grenze04.Value,Integer)
            Else
                Me.Adapter.InsertCommand.Parameters(27).Value = Global.System.DBNull.Value
            End If
            If (Grenze04_Text Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(28).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(28).Value = CType(Grenze04_Text,String)
            End If
            If (Grenze05.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(29).Value = CType(Grenze05.Value,Integer)
            Else
                Me.Adapter.InsertCommand.Parameters(29).Value = Global.System.DBNull.Value
            End If
            If (Grenze05_Text Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(30).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(30).Value = CType(Grenze05_Text,String)
            End If
            If (Grenze06.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(31).Value = CType(Grenze06.Value,Integer)
            Else
                Me.Adapter.InsertCommand.Parameters(31).Value = Global.System.DBNull.Value
            End If
            If (Grenze06_Text Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(32).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(32).Value = CType(Grenze06_Text,String)
            End If
            If (Grenze07.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(33).Value = CType(Grenze07.Value,Integer)
            Else
                Me.Adapter.InsertCommand.Parameters(33).Value = Global.System.DBNull.Value
            End If
            If (Grenze07_Text Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(34).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(34).Value = CType(Grenze07_Text,String)
            End If
            If (Grenze08.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(35).Value = CType(Grenze08.Value,Integer)
            Else
                Me.Adapter.InsertCommand.Parameters(35).Value = Global.System.DBNull.Value
            End If
            If (Grenze08_Text Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(36).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(36).Value = CType(Grenze08_Text,String)
            End If
            If (Grenze09.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(37).Value = CType(Grenze09.Value,Integer)
            Else
                Me.Adapter.InsertCommand.Parameters(37).Value = Global.System.DBNull.Value
            End If
            If (Grenze09_Text Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(38).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(38).Value = CType(Grenze09_Text,String)
            End If
            If (Modul01.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(39).Value = CType(Modul01.Value,Integer)
            Else
                Me.Adapter.InsertCommand.Parameters(39).Value = Global.System.DBNull.Value
            End If
            If (Modul01_Text Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(40).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(40).Value = CType(Modul01_Text,String)
            End If
            If (Modul02.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(41).Value = CType(Modul02.Value,Integer)
            Else
                Me.Adapter.InsertCommand.Parameters(41).Value = Global.System.DBNull.Value
            End If
            If (Modul02_Text Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(42).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(42).Value = CType(Modul02_Text,String)
            End If
            If (Modul03.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(43).Value = CType(Modul03.Value,Integer)
            Else
                Me.Adapter.InsertCommand.Parameters(43).Value = Global.System.DBNull.Value
            End If
            If (Modul03_Text Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(44).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(44).Value = CType(Modul03_Text,String)
            End If
            If (Modul04.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(45).Value = CType(Modul04.Value,Integer)
            Else
                Me.Adapter.InsertCommand.Parameters(45).Value = Global.System.DBNull.Value
            End If
            If (Modul04_Text Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(46).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(46).Value = CType(Modul04_Text,String)
            End If
            If (Modul05.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(47).Value = CType(Modul05.Value,Integer)
            Else
                Me.Adapter.InsertCommand.Parameters(47).Value = Global.System.DBNull.Value
            End If
            If (Modul05_Text Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(48).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(48).Value = CType(Modul05_Text,String)
            End If
            If (Modul06.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(49).Value = CType(Modul06.Value,Integer)
            Else
                Me.Adapter.InsertCommand.Parameters(49).Value = Global.System.DBNull.Value
            End If
            If (Modul06_Text Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(50).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(50).Value = CType(Modul06_Text,String)
            End If
            If (Modul07.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(51).Value = CType(Modul07.Value,Integer)
            Else
                Me.Adapter.InsertCommand.Parameters(51).Value = Global.System.DBNull.Value
            End If
            If (Modul07_Text Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(52).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(52).Value = CType(Modul07_Text,String)
            End If
            If (Modul08.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(53).Value = CType(Modul08.Value,Integer)
            Else
                Me.Adapter.InsertCommand.Parameters(53).Value = Global.System.DBNull.Value
            End If
            If (Modul08_Text Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(54).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(54).Value = CType(Modul08_Text,String)
            End If
            If (Modul09.HasValue = true) Then
                Me.Adapter.InsertCommand.Parameters(55).Value = CType(Modul09.Value,Integer)
            Else
                Me.Adapter.InsertCommand.Parameters(55).Value = Global.System.DBNull.Value
            End If
            If (Modul09_Text Is Nothing) Then
                Me.Adapter.InsertCommand.Parameters(56).Value = Global.System.DBNull.Value
            Else
                Me.Adapter.InsertCommand.Parameters(56).Value = CType(Modul09_Text,String)
            End If
            Dim previousConnectionState As Global.System.Data.ConnectionState = Me.Adapter.InsertCommand.Connection.State
            If ((Me.Adapter.InsertCommand.Connection.State And Global.System.Data.ConnectionState.Open)  _
                        <> Global.System.Data.ConnectionState.Open) Then
                Me.Adapter.InsertCommand.Connection.Open
            End If
            Try 
                Dim returnValue As Integer = Me.Adapter.InsertCommand.ExecuteNonQuery
                Return returnValue
            Finally
                If (previousConnectionState = Global.System.Data.ConnectionState.Closed) Then
                    Me.Adapter.InsertCommand.Connection.Close
                End If
            End Try
        End Function
    End Class
    
End Namespace
