' Holds one serialisable set of payroll export settings and turns raw values into the text fields
' an export writes. The AppendField overloads format strings, numbers, integers and dates by the
' delimiter, decimal and date settings stored on the same instance, and GetChar maps delimiter
' choices to actual characters. CreateOutputFolder and GetFullFileName prepare the target path,
' and the shared Save writes a finished StringBuilder with a chosen encoding. Encodings travel
' through serialisation only as web names, which rebuild the Encoding objects when set.
Imports System.IO
Imports System.Runtime.Serialization
Namespace Settlements
''' <summary>
''' DataContract makes serialisation opt-in, so only members marked DataMember are written;
''' CostCenterIdSupported, CostUnitIdSupported and the two Encoding properties are left out.
''' </summary>
<DataContract()> _
 Public Class ExportParameter
 ''' <summary>
 ''' Values start at 1, so a default zero matches no member and GetExportFormatName falls through to
 ''' the enum's ToString.
 ''' </summary>
 Public Enum ExportFormatEnum
  LohnUndGehalt = 1
  Sage = 2
  Addison = 3
  LODAS = 4
  Lexware = 5
 End Enum

 Public Enum UseEnum
  NotSupported
  SupportedDontUse
  SupportedUse
 End Enum

 ''' <summary>
 ''' Each member fixes which date parts carry real values: in Format00MMYYYY and Format0000YYYY the
 ''' day, or day and month, are written as literal 00, in the two 01 variants as 01.
 ''' </summary>
 Public Enum DateFormatEnum
  FormatDDMMYYYY = 0
  Format00MMYYYY = 1
  Format0000YYYY = 2
  Format01MMYYYY = 3
  Format0101YYYY = 4
 End Enum

 ''' <summary>
 ''' Members None to Slash map to fixed characters in GetChar; Other is pinned at 999 and resolves
 ''' to a separately stored character instead.
 ''' </summary>
 Public Enum DelimiterEnum
  None
  Tabulator
  Space
  Comma
  Semicolon
  EnterReturn
  Star
  Pipe
  Backslash
  Tilde
  Dollar
  Paragraph
  Quote
  DoubleQuote
  Dot
  Slash
  Other = 999
 End Enum

 Public Property CostCenterIdSupported As Boolean

 Public Property CostUnitIdSupported As Boolean

 ''' <summary>
 ''' always {Guid.NewGuid} for new entries
 ''' it is easier to implement ExportParameter objects in an entity framework model then.
 ''' Otherwise we would have to enrich {User} with properties for each export format or implement
 ''' a session state for multiple settings for this. (Hard disk-readable user settings files
 ''' would be the worst idea imaginable in a world of networks and web technologie.)
 ''' </summary>
 ''' <returns></returns>
 <DataMember()> _
Public Property SettingUID As System.Guid
 <DataMember()> _
Public Property FirmUID As System.Guid

 <DataMember()> _
 Public Property ExportFormat As ExportFormatEnum
 <DataMember()> _
 Public Property Title As String

 <DataMember()> _
 Public Property OutputFolder As String

 <DataMember()> _
 Public Property TaxConsultantNumber As String
 <DataMember()> _
 Public Property ClientNumber As String
 <DataMember()> _
 Public Property Year As Integer
 <DataMember()> _
 Public Property Month As Integer

 <DataMember()> _
 Public Property UseExternalEmployeeIds As Boolean

 <DataMember()> _
 Public Property FieldDelimiters As List(Of DelimiterEnum)
 <DataMember()> _
 Public Property FieldDelimiter As DelimiterEnum
 ''' <summary>
 ''' Supplies the character whenever a delimiter setting is Other, including record and text
 ''' delimiters, because the instance GetChar always passes this value.
 ''' </summary>
 <DataMember()> _
 Public Property OtherFieldDelimiter As Char
 <DataMember()> _
 Public Property RecordDelimiters As List(Of DelimiterEnum)
 <DataMember()> _
 Public Property RecordDelimiter As DelimiterEnum
 <DataMember()> _
 Public Property TextDelimiters As List(Of DelimiterEnum)
 <DataMember()> _
 Public Property TextDelimiter As DelimiterEnum

 <DataMember()> _
 Public Property CommentsAllowed As Boolean
 <DataMember()> _
 Public Property CommentChar As Char

 <DataMember()> _
 Public Property DecimalPointDelimiter As Char

 <DataMember()> _
 Public Property DatePartDelimiter As Char
 <DataMember()> _
 Public Property RemoveApostrophe As Boolean
 <DataMember()> _
 Public Property FullDateFormat As DateFormatEnum
 <DataMember()> _
 Public Property MonthYearFormat As DateFormatEnum
 <DataMember()> _
 Public Property YearFormat As DateFormatEnum
 <DataMember()> _
 Public Property UseCostCenterId As UseEnum
 <DataMember()> _
 Public Property UseCostUnitId As UseEnum

 ''' <summary>
 ''' Defaults to UTF-16 (Encoding.Unicode) and is serialised only through DataFileEncodingWebName.
 ''' </summary>
 Public Property DataFileEncoding As Text.Encoding = Text.Encoding.Unicode

 Public Property ConfigurationFileEncoding As Text.Encoding = Text.Encoding.Unicode

 ''' <summary>
 ''' for serialization<see cref="DataFileEncoding"/>
 ''' </summary>
 ''' <value>
 ''' <see cref="Text.Encoding.WebName"/>-property of <see cref="DataFileEncoding"/>
 ''' </value>
 ''' <returns>
 ''' Alwways <see cref="DataFileEncoding"/> web name
 ''' </returns>
 <DataMember()> _
 Public Property DataFileEncodingWebName As String
  Get
   Return DataFileEncoding.WebName
  End Get
  Set(value As String)
   ' GetEncoding throws for unknown or null names; any exception is swallowed and the encoding
   ' falls back to Unicode, so a bad stored name loads as UTF-16 instead of failing.
   Try
    DataFileEncoding = Text.Encoding.GetEncoding(value)
   Catch
    DataFileEncoding = Text.Encoding.Unicode
   End Try
  End Set
 End Property

 ''' <summary>
 ''' for serialization<see cref="ConfigurationFileEncoding"/>
 ''' </summary>
 ''' <value>
 ''' <see cref="Text.Encoding.WebName"/>-property of <see cref="ConfigurationFileEncoding"/>
 ''' </value>
 ''' <returns>
 ''' Alwways <see cref="ConfigurationFileEncoding"/> web name
 ''' </returns>
 <DataMember()> _
 Public Property ConfigurationFileEncodingWebName As String
  Get
   Return ConfigurationFileEncoding.WebName
  End Get
  Set(value As String)
   ' Same fallback as DataFileEncodingWebName: an unusable name leaves UTF-16 in place.
   Try
    ConfigurationFileEncoding = Text.Encoding.GetEncoding(value)
   Catch
    ConfigurationFileEncoding = Text.Encoding.Unicode
   End Try
  End Set
 End Property

 ''' <summary>
 ''' When RemoveApostrophe is set, every single quote (the Quote delimiter character) is stripped,
 ''' so "it's" becomes "its"; a null value stays null because of the ?. operator.
 ''' </summary>
 Friend Function AppendField(value As String) As String
  If RemoveApostrophe Then
   Return value?.Replace(GetChar(DelimiterEnum.Quote).ToString, String.Empty)
  Else
   Return value
  End If
 End Function

 Friend Function AppendField(value As Double) As String
  ' Formats with two decimals and no group separator in the invariant culture, then swaps only a '.'
  ' for DecimalPointDelimiter. Example: 1234.5 becomes "1234.50", which with ',' turns into
  ' "1234,50".
  Return value.ToString("0.00", System.Globalization.CultureInfo.InvariantCulture).Replace("."c, DecimalPointDelimiter)
 End Function

 ''' <summary>
 ''' Integer.ToString writes no group separators, so the field is plain digits.
 ''' </summary>
 Friend Function AppendField(value As Integer) As String
  Return value.ToString
 End Function

 ''' <summary>
 ''' An omitted format means FullDateFormat. With '.' as DatePartDelimiter, day 7 and month 9 give
 ''' "07.09." followed by the four-digit year for FormatDDMMYYYY, and "01.09." plus the year for
 ''' Format01MMYYYY. An undefined enum value falls back to ToShortDateString, which follows the
 ''' current culture and ignores DatePartDelimiter.
 ''' </summary>
 Friend Function AppendField(value As Date, Optional format As DateFormatEnum? = Nothing) As String
  If format Is Nothing Then format = FullDateFormat
  Select Case format
   Case DateFormatEnum.FormatDDMMYYYY
    Return String.Format("{0:00}{1}{2:00}{3}{4:0000}", value.Day, DatePartDelimiter, value.Month, DatePartDelimiter, value.Year)
   Case DateFormatEnum.Format00MMYYYY
    Return String.Format("00{0}{1:00}{2}{3:0000}", DatePartDelimiter, value.Month, DatePartDelimiter, value.Year)
   Case DateFormatEnum.Format0000YYYY
    Return String.Format("00{0}00{1}{2:0000}", DatePartDelimiter, DatePartDelimiter, value.Year)
   Case DateFormatEnum.Format01MMYYYY
    Return String.Format("01{0}{1:00}{2}{3:0000}", DatePartDelimiter, value.Month, DatePartDelimiter, value.Year)
   Case DateFormatEnum.Format0101YYYY
    Return String.Format("01{0}01{1}{2:0000}", DatePartDelimiter, DatePartDelimiter, value.Year)
   Case Else
    Return value.ToShortDateString
  End Select
 End Function

 ''' <summary>
 ''' Produces a pattern label instead of a value: the same layout as the Date overload, with TT, MM
 ''' and JJJJ where that overload writes day, month and year, separated by DatePartDelimiter.
 ''' </summary>
 Friend Function AppendField(format As DateFormatEnum) As String
  Select Case format
   Case DateFormatEnum.FormatDDMMYYYY
    Return String.Concat("TT", DatePartDelimiter, "MM", DatePartDelimiter, "JJJJ")
   Case DateFormatEnum.Format00MMYYYY
    Return String.Concat("00", DatePartDelimiter, "MM", DatePartDelimiter, "JJJJ")
   Case DateFormatEnum.Format0000YYYY
    Return String.Concat("00", DatePartDelimiter, "00", DatePartDelimiter, "JJJJ")
   Case DateFormatEnum.Format01MMYYYY
    Return String.Concat("01", DatePartDelimiter, "MM", DatePartDelimiter, "JJJJ")
   Case DateFormatEnum.Format0101YYYY
    Return String.Concat("01", DatePartDelimiter, "01", DatePartDelimiter, "JJJJ")
   Case Else
    Return format.ToString
  End Select
 End Function

 ''' <summary>
 ''' Chooses the external id when UseExternalEmployeeIds is set, otherwise the internal EmployeeId
 ''' converted to text.
 ''' </summary>
 Friend Function GetEmployeeId(data As Settlement) As String
  If UseExternalEmployeeIds Then
   Return data.EmployeeExternalId
  Else
   Return data.EmployeeId.ToString
  End If
 End Function

 ''' <summary>
 ''' Creates the folder when absent and checks again, so a folder that still does not exist stops
 ''' the export with a DirectoryNotFoundException naming the path.
 ''' </summary>
 Friend Sub CreateOutputFolder()
  If Not Directory.Exists(OutputFolder) Then
   Directory.CreateDirectory(OutputFolder)
  End If
  If Not Directory.Exists(OutputFolder) Then
   Throw New DirectoryNotFoundException(String.Format("Directory {0} could not be created.", OutputFolder))
  End If
 End Sub

 ''' <summary>
 ''' A blank name yields an empty string, which Save treats as nothing to write. Otherwise any
 ''' existing file at that path is deleted first, so each export starts from an empty file, and if
 ''' it survives deletion an exception stops the export.
 ''' </summary>
 Friend Function GetFullFileName(fileNameOnly As String) As String
  If String.IsNullOrWhiteSpace(fileNameOnly) Then
   Return String.Empty
  Else
   Dim FullName As String = Path.Combine(OutputFolder, fileNameOnly)
   If File.Exists(FullName) Then File.Delete(FullName)
   If File.Exists(FullName) Then
    Throw New Exception(String.Format("File {0} could not be deleted.", FullName))
   Else
    Return FullName
   End If
  End If
 End Function

 ''' <summary>
 ''' Builds an ExportParameterLohnUndGehalt with a fresh SettingUID, the given firm, the
 ''' LohnUndGehalt format and the user's desktop as output folder; all other settings keep their
 ''' type defaults.
 ''' </summary>
 Public Shared Function GetDefaultExportParameter(firmUID As Guid) As ExportParameter
  Return New ExportParameterLohnUndGehalt() With {.SettingUID = System.Guid.NewGuid, .FirmUID = firmUID, .ExportFormat = ExportFormatEnum.LohnUndGehalt, .OutputFolder = My.Computer.FileSystem.SpecialDirectories.Desktop, .Title = "Lohn & Gehalt"}
 End Function

 ''' <summary>
 ''' Display names for the formats; an undefined value shows its numeric enum text.
 ''' </summary>
 Public Shared Function GetExportFormatName(format As ExportFormatEnum) As String
  Select Case format
   Case ExportFormatEnum.LohnUndGehalt
    Return "DATEV Lohn & Gehalt"
   Case ExportFormatEnum.Sage
    Return "Sage"
   Case ExportFormatEnum.Addison
    Return "addison | Lohn & Gehalt"
   Case ExportFormatEnum.LODAS
    Return "DATEV LODAS"
   Case ExportFormatEnum.Lexware
    Return "Lexware Lohn + Gehalt"
   Case Else
    Return format.ToString
  End Select
 End Function

 ''' <summary>
 ''' German display text for the three UseEnum states, with the enum's ToString for anything else.
 ''' </summary>
 Public Shared Function GetUseEnumName(use As UseEnum) As String
  Select Case use
   Case UseEnum.NotSupported
    Return "Nicht unterstützt"
   Case UseEnum.SupportedDontUse
    Return "Nicht benutzen"
   Case UseEnum.SupportedUse
    Return "Benutzen"
   Case Else
    Return use.ToString
  End Select
 End Function

 ''' <summary>
 ''' A blank fileName writes nothing yet still returns True, and any write error is rethrown, so
 ''' callers get True or an exception, never False. Opening with append False replaces existing
 ''' content.
 ''' </summary>
 Public Shared Function Save(fileName As String, stringBuilder As Text.StringBuilder, encoding As Text.Encoding) As Boolean
  Try
   If Not String.IsNullOrWhiteSpace(fileName) Then
    Using sw As IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(fileName, False, encoding)
     sw.Write(stringBuilder.ToString)
     sw.Close()
    End Using
   End If
   Return True
  Catch ex As Exception
   Throw ex
  End Try
 End Function

 ''' <summary>
 ''' Resolves Other through OtherFieldDelimiter for every kind of delimiter.
 ''' </summary>
 Friend Function GetChar(delimiter As DelimiterEnum) As Char
  Return GetChar(delimiter, OtherFieldDelimiter)
 End Function

 ''' <summary>
 ''' None and undefined values return Nothing, which for Char is the zero character; EnterReturn
 ''' yields only a carriage return, not CR plus LF.
 ''' </summary>
 Public Shared Function GetChar(delimiter As DelimiterEnum, otherFieldDelimiter As Char) As Char
  Select Case delimiter
   Case DelimiterEnum.None
    Return Nothing
   Case DelimiterEnum.Tabulator
    Return vbTab
   Case DelimiterEnum.Space
    Return " "c
   Case DelimiterEnum.Comma
    Return ","c
   Case DelimiterEnum.Semicolon
    Return ";"c
   Case DelimiterEnum.EnterReturn
    Return vbCr
   Case DelimiterEnum.Star
    Return "*"c
   Case DelimiterEnum.Pipe
    Return "|"c
   Case DelimiterEnum.Backslash
    Return "\"c
   Case DelimiterEnum.Tilde
    Return "~"c
   Case DelimiterEnum.Dollar
    Return "$"c
   Case DelimiterEnum.Paragraph
    Return "§"c
   Case DelimiterEnum.Quote
    Return "'"c
   Case DelimiterEnum.DoubleQuote
    Return """"c
   Case DelimiterEnum.Dot
    Return "."c
   Case DelimiterEnum.Slash
    Return "/"c
   Case DelimiterEnum.Other
    Return otherFieldDelimiter
   Case Else
    Return Nothing
  End Select
 End Function

 ''' <summary>
 ''' Display text for delimiter choices: Tabulator, Space and EnterReturn get bracketed labels and
 ''' None and Other get German words, so for those members these strings differ from the characters
 ''' GetChar returns.
 ''' </summary>
 Public Shared Function DelimiterAsString(delimiter As DelimiterEnum) As String
  Select Case delimiter
   Case DelimiterEnum.Backslash
    Return "\"
   Case DelimiterEnum.Comma
    Return ","
   Case DelimiterEnum.Dollar
    Return "$"
   Case DelimiterEnum.Dot
    Return "."
   Case DelimiterEnum.DoubleQuote
    Return """"
   Case DelimiterEnum.EnterReturn
    Return "{ENTER}"
   Case DelimiterEnum.None
    Return "Keins"
   Case DelimiterEnum.Other
    Return "Anderes"
   Case DelimiterEnum.Paragraph
    Return "§"
   Case DelimiterEnum.Pipe
    Return "|"
   Case DelimiterEnum.Quote
    Return "'"
   Case DelimiterEnum.Semicolon
    Return ";"
   Case DelimiterEnum.Space
    Return "{LEERTASTE}"
   Case DelimiterEnum.Star
    Return "*"
   Case DelimiterEnum.Tabulator
    Return "{TAB}"
   Case DelimiterEnum.Tilde
    Return "~"
   Case DelimiterEnum.Slash
    Return "/"
   Case Else
    Return delimiter.ToString
  End Select
 End Function

End Class
End Namespace
