''' <summary>
''' Three linked data classes describe an info item. InfoItems holds display dates, weekday flags,
''' layout values and link data, and owns collections of frames and visibility rows. Each frame and
''' each visibility row points back to its item through InfoItemUID and an InfoItems navigation
''' property. Frames carry titles, texts and font styling. Visibility rows tie an item to an
''' FST_Betriebe and an FST_Abteilungen record.
''' </summary>
Public Class InfoItemFrames
   Public Property InfoItemFrameUID As System.Guid
   Public Property InfoItemUID As System.Guid
   Public Property Titel As String
   Public Property Text1 As String
   Public Property Text2 As String
   Public Property Untertitel As String
   Public Property FontSize As Double
   Public Property Bold As Boolean
   Public Property Italic As Boolean
   Public Property Underline As Boolean
   Public Property StrikeThrou As Boolean
   Public Property SortId As Integer
   Public Property Standardbild As String
   Public Property AnimationMode As Integer
   Public Property AnzeigeDauer As Integer
   ''' <summary>
   ''' Navigation back to the owning item; InfoItemUID above is its key.
   ''' </summary>
   Public Overridable Property InfoItems As InfoItems
End Class


Public Class InfoItems
   ''' <summary>
   ''' Both collections start as empty HashSets, so frames and visibility rows can be added right
   ''' after construction without a null check.
   ''' </summary>
   Public Sub New()
      InfoItemFrames = New HashSet(Of InfoItemFrames)()
      InfoItemSichtbarkeiten = New HashSet(Of InfoItemSichtbarkeiten)()
   End Sub
   Public Property InfoItemUID As System.Guid
   Public Property InfoGruppeUID As System.Guid
   Public Property Datum As Nullable(Of Date)
   Public Property Icon As Integer
   Public Property Hot As Integer
   Public Property SortId As Integer
   ''' <summary>
   ''' AnzeigeStart cannot be null, while AnzeigeEnde is nullable, so an item may have no end date.
   ''' </summary>
   Public Property AnzeigeStart As DateTime
   Public Property AnzeigeEnde As Nullable(Of Date)
   ''' <summary>
   ''' One flag per weekday, Monday through Sunday; Boolean properties default to False, so a new
   ''' item has every day switched off.
   ''' </summary>
   Public Property AnzeigeMontag As Boolean
   Public Property AnzeigeDienstag As Boolean
   Public Property AnzeigeMittwoch As Boolean
   Public Property AnzeigeDonnerstag As Boolean
   Public Property AnzeigeFreitag As Boolean
   Public Property AnzeigeSamstag As Boolean
   Public Property AnzeigeSonntag As Boolean
   Public Property LayoutGröße As Integer
   ''' <summary>
   ''' Colours are stored as plain Integer values, not as a colour type.
   ''' </summary>
   Public Property LayoutBackColor As Integer
   Public Property LayoutBorderColor As Integer
   Public Property LayoutForeColor As Integer
   Public Property LayoutBorderSize As Integer
   Public Property LinkTyp As Integer
   Public Property LinkVerzeichnis As String
   Public Property LinkInhalt As String

   Public Overridable Property FST_InfoGruppen As FST_InfoGruppen
   ''' <summary>
   ''' Typed as ICollection, so the HashSet set in the constructor can be replaced by any other
   ''' collection.
   ''' </summary>
   Public Overridable Property InfoItemFrames As ICollection(Of InfoItemFrames)
   Public Overridable Property InfoItemSichtbarkeiten As ICollection(Of InfoItemSichtbarkeiten)
End Class

Public Class InfoItemSichtbarkeiten
   Public Property InfoItemSichtbarkeitUID As System.Guid
   ''' <summary>
   ''' Both keys are non-nullable Guid values, so each visibility row carries a company key and a
   ''' department key.
   ''' </summary>
   Public Property BetriebUID As System.Guid
   Public Property AbteilungUID As System.Guid
   Public Property InfoItemUID As System.Guid
   Public Overridable Property FST_Abteilungen As FST_Abteilungen
   Public Overridable Property FST_Betriebe As FST_Betriebe
   Public Overridable Property InfoItems As InfoItems
End Class
