' Carries one record as private backing fields behind public get/set properties, and no member
' does more than store and return its value. Guid keys sit beside four Overridable properties that
' hold objects of the types FST_Betriebe, FST_Abteilungen, FST_Arbeitsplätze and FST_Properties.
' Paired from/to values are each stored on their own, so no call order is needed and no pair is
' checked against its partner. Nullable fields let "not set" be told apart from zero or a default
' value.
Imports System.ComponentModel.DataAnnotations 
Partial Public Class Kompetenzanforderungen
	
	''' <summary>
	''' Non-nullable Guid, so it can never be Nothing. Unlike the Nullable Guid fields further down,
	''' it cannot express "no value".
	''' </summary>
	Private _KompetenzanforderungUID As System.Guid
	Public Property KompetenzanforderungUID() As System.Guid
		Set(value As System.Guid)
			Me._KompetenzanforderungUID = value
		End Set
		Get
			Return Me._KompetenzanforderungUID
		End Get
	End Property
	
	''' <summary>
	''' BetriebUID and FST_Betriebe are separate fields, and assigning one never touches the other.
	''' For example, after BetriebUID is set to a different Guid, FST_Betriebe still returns
	''' whatever object was assigned to it last. The same holds for AbteilungUID, ArbeitsplatzUID
	''' and PropertyUID and their object properties.
	''' </summary>
	Private _BetriebUID As System.Guid
	Public Property BetriebUID() As System.Guid
		Set(value As System.Guid)
			Me._BetriebUID = value
		End Set
		Get
			Return Me._BetriebUID
		End Get
	End Property
	
	Private _AbteilungUID As System.Guid
	Public Property AbteilungUID() As System.Guid
		Set(value As System.Guid)
			Me._AbteilungUID = value
		End Set
		Get
			Return Me._AbteilungUID
		End Get
	End Property
	
	Private _ArbeitsplatzUID As System.Guid
	Public Property ArbeitsplatzUID() As System.Guid
		Set(value As System.Guid)
			Me._ArbeitsplatzUID = value
		End Set
		Get
			Return Me._ArbeitsplatzUID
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
	
	Private _PropertyUID As System.Guid
	Public Property PropertyUID() As System.Guid
		Set(value As System.Guid)
			Me._PropertyUID = value
		End Set
		Get
			Return Me._PropertyUID
		End Get
	End Property
	
	''' <summary>
	''' Nothing means no bound was stored, while 0.0 is a real bound of zero. No check ties it to
	''' PropertyMaxValue, so a minimum of 5.0 with a maximum of 2.0 is kept exactly as given.
	''' </summary>
	Private _PropertyMinValue As System.Nullable(Of Double)
	Public Property PropertyMinValue() As System.Nullable(Of Double)
		Set(value As System.Nullable(Of Double))
			Me._PropertyMinValue = value
		End Set
		Get
			Return Me._PropertyMinValue
		End Get
	End Property
	
	Private _PropertyMaxValue As System.Nullable(Of Double)
	Public Property PropertyMaxValue() As System.Nullable(Of Double)
		Set(value As System.Nullable(Of Double))
			Me._PropertyMaxValue = value
		End Set
		Get
			Return Me._PropertyMaxValue
		End Get
	End Property
	
	''' <summary>
	''' TimeSpan accepts negative spans and spans longer than 24 hours. No order between ZeitVon and
	''' ZeitBis is enforced, so 22:00 to 06:00 is stored just as assigned.
	''' </summary>
	Private _ZeitVon As System.Nullable(Of System.TimeSpan)
	Public Property ZeitVon() As System.Nullable(Of System.TimeSpan)
		Set(value As System.Nullable(Of System.TimeSpan))
			Me._ZeitVon = value
		End Set
		Get
			Return Me._ZeitVon
		End Get
	End Property
	
	Private _ZeitBis As System.Nullable(Of System.TimeSpan)
	Public Property ZeitBis() As System.Nullable(Of System.TimeSpan)
		Set(value As System.Nullable(Of System.TimeSpan))
			Me._ZeitBis = value
		End Set
		Get
			Return Me._ZeitBis
		End Get
	End Property
	
	Private _Hinweistext As String
	Public Property Hinweistext() As String
		Set(value As String)
			Me._Hinweistext = value
		End Set
		Get
			Return Me._Hinweistext
		End Get
	End Property
	
	Private _Notwendigkeit As Integer
	Public Property Notwendigkeit() As Integer
		Set(value As Integer)
			Me._Notwendigkeit = value
		End Set
		Get
			Return Me._Notwendigkeit
		End Get
	End Property
	
	''' <summary>
	''' These seven integer counters are independent and have no range check. Each starts at 0 on a
	''' new instance, and negative values are stored unchanged.
	''' </summary>
	Private _KompetenzAnzahlMO As Integer
	Public Property KompetenzAnzahlMO() As Integer
		Set(value As Integer)
			Me._KompetenzAnzahlMO = value
		End Set
		Get
			Return Me._KompetenzAnzahlMO
		End Get
	End Property
	
	Private _KompetenzAnzahlDI As Integer
	Public Property KompetenzAnzahlDI() As Integer
		Set(value As Integer)
			Me._KompetenzAnzahlDI = value
		End Set
		Get
			Return Me._KompetenzAnzahlDI
		End Get
	End Property
	
	Private _KompetenzAnzahlMI As Integer
	Public Property KompetenzAnzahlMI() As Integer
		Set(value As Integer)
			Me._KompetenzAnzahlMI = value
		End Set
		Get
			Return Me._KompetenzAnzahlMI
		End Get
	End Property
	
	Private _KompetenzAnzahlDO As Integer
	Public Property KompetenzAnzahlDO() As Integer
		Set(value As Integer)
			Me._KompetenzAnzahlDO = value
		End Set
		Get
			Return Me._KompetenzAnzahlDO
		End Get
	End Property
	
	Private _KompetenzAnzahlFR As Integer
	Public Property KompetenzAnzahlFR() As Integer
		Set(value As Integer)
			Me._KompetenzAnzahlFR = value
		End Set
		Get
			Return Me._KompetenzAnzahlFR
		End Get
	End Property
	
	Private _KompetenzAnzahlSA As Integer
	Public Property KompetenzAnzahlSA() As Integer
		Set(value As Integer)
			Me._KompetenzAnzahlSA = value
		End Set
		Get
			Return Me._KompetenzAnzahlSA
		End Get
	End Property
	
	Private _KompetenzAnzahlSO As Integer
	Public Property KompetenzAnzahlSO() As Integer
		Set(value As Integer)
			Me._KompetenzAnzahlSO = value
		End Set
		Get
			Return Me._KompetenzAnzahlSO
		End Get
	End Property
	
	''' <summary>
	''' ZeitraumKategorie, ZeitraumGruppe, Zeitraum and Tagesklasse hold only Guids, with no object
	''' property beside them. Nothing marks an unset reference.
	''' </summary>
	Private _ZeitraumKategorie As System.Nullable(Of System.Guid)
	Public Property ZeitraumKategorie() As System.Nullable(Of System.Guid)
		Set(value As System.Nullable(Of System.Guid))
			Me._ZeitraumKategorie = value
		End Set
		Get
			Return Me._ZeitraumKategorie
		End Get
	End Property
	
	Private _ZeitraumGruppe As System.Nullable(Of System.Guid)
	Public Property ZeitraumGruppe() As System.Nullable(Of System.Guid)
		Set(value As System.Nullable(Of System.Guid))
			Me._ZeitraumGruppe = value
		End Set
		Get
			Return Me._ZeitraumGruppe
		End Get
	End Property
	
	Private _Zeitraum As System.Nullable(Of System.Guid)
	Public Property Zeitraum() As System.Nullable(Of System.Guid)
		Set(value As System.Nullable(Of System.Guid))
			Me._Zeitraum = value
		End Set
		Get
			Return Me._Zeitraum
		End Get
	End Property
	
	Private _Tagesklasse As System.Nullable(Of System.Guid)
	Public Property Tagesklasse() As System.Nullable(Of System.Guid)
		Set(value As System.Nullable(Of System.Guid))
			Me._Tagesklasse = value
		End Set
		Get
			Return Me._Tagesklasse
		End Get
	End Property
	
	''' <summary>
	''' These are floating-point bounds, so 0.1 + 0.2 does not compare equal to 0.3. Exact equality
	''' tests on these values can miss. No order between Von and Bis is enforced.
	''' </summary>
	Private _UmsatzbereichVon As System.Nullable(Of Double)
	Public Property UmsatzbereichVon() As System.Nullable(Of Double)
		Set(value As System.Nullable(Of Double))
			Me._UmsatzbereichVon = value
		End Set
		Get
			Return Me._UmsatzbereichVon
		End Get
	End Property
	
	Private _UmsatzbereichBis As System.Nullable(Of Double)
	Public Property UmsatzbereichBis() As System.Nullable(Of Double)
		Set(value As System.Nullable(Of Double))
			Me._UmsatzbereichBis = value
		End Set
		Get
			Return Me._UmsatzbereichBis
		End Get
	End Property
	
	''' <summary>
	''' Aktiv has three states: True, False or Nothing. Code that must treat "unset" differently
	''' from False has to test HasValue.
	''' </summary>
	Private _Aktiv As System.Nullable(Of Boolean)
	Public Property Aktiv() As System.Nullable(Of Boolean)
		Set(value As System.Nullable(Of Boolean))
			Me._Aktiv = value
		End Set
		Get
			Return Me._Aktiv
		End Get
	End Property
	
	''' <summary>
	''' Date carries a time of day. A GültigBis at midnight is therefore earlier than Now at any
	''' later time that same day, while it equals Date.Today.
	''' </summary>
	Private _GültigAb As System.Nullable(Of Date)
	Public Property GültigAb() As System.Nullable(Of Date)
		Set(value As System.Nullable(Of Date))
			Me._GültigAb = value
		End Set
		Get
			Return Me._GültigAb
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
	
	Private _FST_Abteilungen As FST_Abteilungen
	''' <summary>
	''' Overridable lets a derived type replace this getter and setter. On a subclass instance,
	''' reading the property may run code other than the plain field access shown here.
	''' </summary>
	Public Overridable Property FST_Abteilungen() As FST_Abteilungen
		Set(value As FST_Abteilungen)
			Me._FST_Abteilungen = value
		End Set
		Get
			Return Me._FST_Abteilungen
		End Get
	End Property
	
	Private _FST_Arbeitsplätze As FST_Arbeitsplätze
	Public Overridable Property FST_Arbeitsplätze() As FST_Arbeitsplätze
		Set(value As FST_Arbeitsplätze)
			Me._FST_Arbeitsplätze = value
		End Set
		Get
			Return Me._FST_Arbeitsplätze
		End Get
	End Property
	
	Private _FST_Betriebe As FST_Betriebe
	Public Overridable Property FST_Betriebe() As FST_Betriebe
		Set(value As FST_Betriebe)
			Me._FST_Betriebe = value
		End Set
		Get
			Return Me._FST_Betriebe
		End Get
	End Property
	
	Private _FST_Properties As FST_Properties
	Public Overridable Property FST_Properties() As FST_Properties
		Set(value As FST_Properties)
			Me._FST_Properties = value
		End Set
		Get
			Return Me._FST_Properties
		End Get
	End Property
End Class
