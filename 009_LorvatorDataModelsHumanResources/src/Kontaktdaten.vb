' Holds one record of name, company, postal fields, customer and contract numbers, a contact
' person, email, two phone numbers, fax, two optional from/to pairs and a note. Each field sits
' behind a get/set property that stores and returns the value unchanged, so the record carries no
' rules of its own.
Imports System.ComponentModel.DataAnnotations 
Partial Public Class Kontaktdaten
	
	Private _KontaktUID As System.Guid
	Public Property KontaktUID() As System.Guid
		Set(value As System.Guid)
			Me._KontaktUID = value
		End Set
		Get
			Return Me._KontaktUID
		End Get
	End Property
	
	''' <summary>
	''' KontaktUID (a Guid) and KontaktID (an Integer) are independent identifiers, and neither is
	''' derived from the other. Code that matches records has to pick one and use it consistently.
	''' </summary>
	Private _KontaktID As Integer
	Public Property KontaktID() As Integer
		Set(value As Integer)
			Me._KontaktID = value
		End Set
		Get
			Return Me._KontaktID
		End Get
	End Property
	
	Private _Name As String
	Public Property Name() As String
		Set(value As String)
			Me._Name = value
		End Set
		Get
			Return Me._Name
		End Get
	End Property
	
	Private _Firma As String
	Public Property Firma() As String
		Set(value As String)
			Me._Firma = value
		End Set
		Get
			Return Me._Firma
		End Get
	End Property
	
	Private _Straße As String
	Public Property Straße() As String
		Set(value As String)
			Me._Straße = value
		End Set
		Get
			Return Me._Straße
		End Get
	End Property
	
	''' <summary>
	''' PLZ is a String, so a value such as "01234" keeps its leading zero. Stored as a number, it
	''' would become 1234.
	''' </summary>
	Private _PLZ As String
	Public Property PLZ() As String
		Set(value As String)
			Me._PLZ = value
		End Set
		Get
			Return Me._PLZ
		End Get
	End Property
	
	Private _Ort As String
	Public Property Ort() As String
		Set(value As String)
			Me._Ort = value
		End Set
		Get
			Return Me._Ort
		End Get
	End Property
	
	''' <summary>
	''' Nothing means no number, which is not the same as 0. As integers, these fields cannot hold
	''' leading zeros or letters, and they are limited to the Int32 range, up to 2147483647.
	''' </summary>
	Private _KdNr As System.Nullable(Of Integer)
	Public Property KdNr() As System.Nullable(Of Integer)
		Set(value As System.Nullable(Of Integer))
			Me._KdNr = value
		End Set
		Get
			Return Me._KdNr
		End Get
	End Property
	
	Private _ServVertrNr As System.Nullable(Of Integer)
	Public Property ServVertrNr() As System.Nullable(Of Integer)
		Set(value As System.Nullable(Of Integer))
			Me._ServVertrNr = value
		End Set
		Get
			Return Me._ServVertrNr
		End Get
	End Property
	
	Private _Ansprechpartner As String
	Public Property Ansprechpartner() As String
		Set(value As String)
			Me._Ansprechpartner = value
		End Set
		Get
			Return Me._Ansprechpartner
		End Get
	End Property
	
	Private _Email As String
	Public Property Email() As String
		Set(value As String)
			Me._Email = value
		End Set
		Get
			Return Me._Email
		End Get
	End Property
	
	Private _Telefon1 As String
	Public Property Telefon1() As String
		Set(value As String)
			Me._Telefon1 = value
		End Set
		Get
			Return Me._Telefon1
		End Get
	End Property
	
	Private _Telefon2 As String
	Public Property Telefon2() As String
		Set(value As String)
			Me._Telefon2 = value
		End Set
		Get
			Return Me._Telefon2
		End Get
	End Property
	
	Private _Fax As String
	Public Property Fax() As String
		Set(value As String)
			Me._Fax = value
		End Set
		Get
			Return Me._Fax
		End Get
	End Property
	
	''' <summary>
	''' Each of these Nullable(Of Date) values holds both a date and a time of day. Each von/bis
	''' pair is stored with no check that von comes before bis.
	''' </summary>
	Private _Tele1_von As System.Nullable(Of Date)
	Public Property Tele1_von() As System.Nullable(Of Date)
		Set(value As System.Nullable(Of Date))
			Me._Tele1_von = value
		End Set
		Get
			Return Me._Tele1_von
		End Get
	End Property
	
	Private _Tele1_bis As System.Nullable(Of Date)
	Public Property Tele1_bis() As System.Nullable(Of Date)
		Set(value As System.Nullable(Of Date))
			Me._Tele1_bis = value
		End Set
		Get
			Return Me._Tele1_bis
		End Get
	End Property
	
	Private _Tele2_von As System.Nullable(Of Date)
	Public Property Tele2_von() As System.Nullable(Of Date)
		Set(value As System.Nullable(Of Date))
			Me._Tele2_von = value
		End Set
		Get
			Return Me._Tele2_von
		End Get
	End Property
	
	Private _Tele2_bis As System.Nullable(Of Date)
	Public Property Tele2_bis() As System.Nullable(Of Date)
		Set(value As System.Nullable(Of Date))
			Me._Tele2_bis = value
		End Set
		Get
			Return Me._Tele2_bis
		End Get
	End Property
	
	Private _Notiz As String
	Public Property Notiz() As String
		Set(value As String)
			Me._Notiz = value
		End Set
		Get
			Return Me._Notiz
		End Get
	End Property
End Class
