' Holds one record that points to another through a LinkTyp integer and a LinkUID Guid. It also
' holds a label, a string value, a type code, an optional validity range, a visibility level and a
' default flag. All members are plain backing fields behind get/set properties, with no checks and
' no derived values.
Imports System.ComponentModel.DataAnnotations 
Partial Public Class Kontaktwege
	
	Private _KontaktwegUID As System.Guid
	Public Property KontaktwegUID() As System.Guid
		Set(value As System.Guid)
			Me._KontaktwegUID = value
		End Set
		Get
			Return Me._KontaktwegUID
		End Get
	End Property
	
	''' <summary>
	''' LinkUID has no matching object property, so this class never resolves the referenced record.
	''' LinkTyp and LinkUID are kept only as raw values.
	''' </summary>
	Private _LinkTyp As Integer
	Public Property LinkTyp() As Integer
		Set(value As Integer)
			Me._LinkTyp = value
		End Set
		Get
			Return Me._LinkTyp
		End Get
	End Property
	
	Private _LinkUID As System.Guid
	Public Property LinkUID() As System.Guid
		Set(value As System.Guid)
			Me._LinkUID = value
		End Set
		Get
			Return Me._LinkUID
		End Get
	End Property
	
	Private _Bezeichnung As String
	Public Property Bezeichnung() As String
		Set(value As String)
			Me._Bezeichnung = value
		End Set
		Get
			Return Me._Bezeichnung
		End Get
	End Property
	
	Private _Wert As String
	Public Property Wert() As String
		Set(value As String)
			Me._Wert = value
		End Set
		Get
			Return Me._Wert
		End Get
	End Property
	
	Private _Typ As Integer
	Public Property Typ() As Integer
		Set(value As Integer)
			Me._Typ = value
		End Set
		Get
			Return Me._Typ
		End Get
	End Property
	
	Private _GültigVon As System.Nullable(Of Date)
	Public Property GültigVon() As System.Nullable(Of Date)
		Set(value As System.Nullable(Of Date))
			Me._GültigVon = value
		End Set
		Get
			Return Me._GültigVon
		End Get
	End Property
	
	Private _GültigBis As System.Nullable(Of Date)
	Public Property GültigBis() As System.Nullable(Of Date)
		Set(value As System.Nullable(Of Date))
			Me._GültigBis = value
		End Set
		Get
			Return Me._GültigBis
		End Get
	End Property
	
	''' <summary>
	''' Sichtbarkeitslevel is an unchecked Integer that starts at 0, and any value, including a
	''' negative one, is stored unchanged.
	''' </summary>
	Private _Sichtbarkeitslevel As Integer
	Public Property Sichtbarkeitslevel() As Integer
		Set(value As Integer)
			Me._Sichtbarkeitslevel = value
		End Set
		Get
			Return Me._Sichtbarkeitslevel
		End Get
	End Property
	
	''' <summary>
	''' IstStandard is a plain Boolean, so a new instance starts at False. Nothing here prevents
	''' several records from all being True.
	''' </summary>
	Private _IstStandard As Boolean
	Public Property IstStandard() As Boolean
		Set(value As Boolean)
			Me._IstStandard = value
		End Set
		Get
			Return Me._IstStandard
		End Get
	End Property
End Class
