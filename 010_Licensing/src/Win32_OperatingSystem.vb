Option Strict On
Imports System.Xml.Serialization

''' <summary>
''' Win32_OperatingSystem
'''
''' 12/27/2016 
'''
''' The Win32_OperatingSystem WMI class represents a Windows-based operating system installed on a computer. 
''' Any operating system that can run on Win32 is a descendent (or descendent) of this class. Win32_ComputerSystem has a one-to-many relationship with this class.
'''
''' To retrieve the status of the service pack on a specific computer use the ServicePackMajorVersion and ServicePackMinorVersion properties of this class.
'''
''' Win32_OperatingSystem is a singleton class. For more information, see Singleton Classes.
''' </summary>
<CLSCompliant(False)>
Public Class Win32_OperatingSystem
    Inherits CIM_OperatingSystem
    ''' <summary>
    ''' Win32_OperatingSystem
    ''' </summary>
    Public Sub New()
        ' XmlSerializer needs a public parameterless constructor to rebuild this record from XML;
        ' without it, deserialization fails. An instance made here keeps every field at its
        ' default until the properties are set.
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Win32_OperatingSystem
    ''' </summary>
    Public Sub New(ByVal ManagementObject As System.Management.ManagementObject)
        ' This enum member names the class to the shared helper. It must stay the
        ' Win32_OperatingSystem member, because the helper fills Me, and this type's properties
        ' are the ones being set.
        ' Me is passed so the helper fills this instance in place, and the constructor returns no
        ' other object.
        Win32_ManagementObjectHelper.CreateWin32Instance(Me, ManagementObject, Win32_ManagementObjectHelper.Win32ClassEnum.Win32_OperatingSystem)
    End Sub

#Region "WMI Properties"
    ''' <summary>
    ''' BootDevice
    ''' Name of the disk drive from which the Windows operating system starts.
    ''' </summary>
    Public Property BootDevice() As String
        Get
            Return _BootDevice
        End Get
        Set(ByVal value As String)
            _BootDevice = value
        End Set
    End Property
    ''' <summary>
    ''' BuildNumber
    ''' Build number for an operating system. This is most often used for internal versions of software as opposed to release version numbers, such as service pack updates or major version upgrades. 
    ''' This property is inherited from Win32_OperatingSystem.
    ''' </summary>
    Public Property BuildNumber() As String
        Get
            Return _BuildNumber
        End Get
        Set(ByVal value As String)
            _BuildNumber = value
        End Set
    End Property
    ''' <summary>
    ''' BuildType
    ''' Type of build used for an operating system. This is most often used to distinguish free vs. checked (debug) builds. 
    ''' This property is inherited from Win32_OperatingSystem.
    ''' </summary>
    Public Property BuildType() As String
        Get
            Return _BuildType
        End Get
        Set(ByVal value As String)
            _BuildType = value
        End Set
    End Property
    ''' <summary>
    ''' CodeSet
    ''' Windows character set used by the operating system.
    ''' </summary>
    Public Property CodeSet() As String
        Get
            Return _CodeSet
        End Get
        Set(ByVal value As String)
            _CodeSet = value
        End Set
    End Property
    ''' <summary>
    ''' CountryCode
    ''' Code for the country/region that is used by the operating system. Values are based on international phone dialing prefixes--see Table A.2 at the International Telecommunications Union (ITU) Internet site for a list of these values.
    ''' </summary>
    Public Property CountryCode() As String
        Get
            Return _CountryCode
        End Get
        Set(ByVal value As String)
            _CountryCode = value
        End Set
    End Property
    ''' <summary>
    ''' CSDVersion
    ''' Latest service pack installed on a computer. If no service pack is installed, the string is NULL.
    ''' </summary>
    Public Property CSDVersion() As String
        Get
            Return _CSDVersion
        End Get
        Set(ByVal value As String)
            _CSDVersion = value
        End Set
    End Property
    ''' <summary>
    ''' DataExecutionPrevention_32BitApplications
    ''' True, If the Data Execution Prevention (DEP) security feature is on and windows is configured to run 32-bit applications with DEP. {DEP is a hardware feature designed to prevent buffer overruns caused by malicious code.} 
    ''' When DEP is running in this mode: {If the processor hardware supports DEP then it sets the HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Services\Disable\ExecuteValue registry key to DWORD 00000000. Also, it does support DEP for 32-bit applications.} 
    ''' It can also be achieved by using the Boot Configuration Data store editor/setting nx Policy_OptOut at bcdedit.exe /set nx Policy_OptOut. 
    ''' This property can also be set using winlogon.exe, which is the Windows NT entry point.
    ''' </summary>
    Public Property DataExecutionPrevention_32BitApplications() As Boolean
        Get
            Return _DataExecutionPrevention_32BitApplications
        End Get
        Set(ByVal value As Boolean)
            _DataExecutionPrevention_32BitApplications = value
        End Set
    End Property
    ''' <summary>
    ''' DataExecutionPrevention_Available
    ''' True, if the data execution prevention security feature is on and configured on the system. Many 64-bit Windows-based computers have hardware components that can prevent buffer overruns caused by malicious code. 
    ''' This property can also be set using winlogon.exe, which is the Windows NT entry point. This property exists for 64-bit operating systems only.
    ''' </summary>
    Public Property DataExecutionPrevention_Available() As Boolean
        Get
            Return _DataExecutionPrevention_Available
        End Get
        Set(ByVal value As Boolean)
            _DataExecutionPrevention_Available = value
        End Set
    End Property
    ''' <summary>
    ''' DataExecutionPrevention_Drivers
    ''' True, if the Data Execution Prevention (DEP) security feature is on and configured to include device drivers and applications. {DEP is a hardware feature designed to prevent buffer overruns caused by malicious code.} 
    ''' When DEP is running in this mode: {If the processor hardware supports DEP then it sets the HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Services\Disable\ExecuteValue registry key to DWORD 00000000. However, it does not support DEP for 32-bit applications.} 
    ''' It can also be achieved by using the Boot Configuration Data store editor/setting nx AlwaysOn at bcdedit.exe /set nx Policy_AlwaysOn. 
    ''' This property can also be set using winlogon.exe, which is the Windows NT entry point.
    ''' </summary>
    Public Property DataExecutionPrevention_Drivers() As Boolean
        Get
            Return _DataExecutionPrevention_Drivers
        End Get
        Set(ByVal value As Boolean)
            _DataExecutionPrevention_Drivers = value
        End Set
    End Property
    ''' <summary>
    ''' DataExecutionPrevention_SupportPolicy
    ''' Data Execution Prevention (DEP) settings:{DEP is a hardware feature designed to prevent buffer overruns caused by malicious code.} 
    ''' 0 - Always Off. DEP is turned off. The processor does not run DEP-monitored code on all programs and services.
    ''' 1 - Always On. DEP is always on. The processor runs DEP-monitored code on all programs and services.
    ''' 2 - OptIn. The default setting is on. Only Windows system executables have DEP turned on. The processor runs DEP-monitored code only on Windows system executables unless an application opts-in to DEP using the SetProcessDEPPolicy API.
    ''' 3 - OptOut. The default setting is off. All processes are DEP turned on. The processor runs DEP-monitored code for all applications and services on the system. An application can opt out using the SetProcessDEPPolicy API.
    '''
    ''' HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Control\Session Manager\Memory Management\ExecuteOptions
    ''' This property can also be set using Winlogon.exe, which is the Windows NT entry point. 
    ''' This property can also be set using the Boot Configuration Data store editor/setting nx Policy_AlwaysOff (0), Policy_AlwaysOn (1), Policy_OptIn (2), or Policy_OptOut (3). This property exists for 64-bit operating systems only.
    ''' </summary>
    Public Property DataExecutionPrevention_SupportPolicy() As Byte
        Get
            Return _DataExecutionPrevention_SupportPolicy
        End Get
        Set(ByVal value As Byte)
            _DataExecutionPrevention_SupportPolicy = value
        End Set
    End Property
    ''' <summary>
    ''' The raw Byte is the only form written to XML. Without XmlIgnore both forms would be
    ''' serialized, and XmlSerializer throws on an enum value that has no named member.
    ''' </summary>
    <XmlIgnore()>
    Public Property DataExecutionPrevention_SupportPolicyAsEnum() As DataExecutionPrevention_SupportPolicyEnum
        Get
            ' CType does no range check, so a policy byte outside 0 to 3 comes back as an unnamed
            ' enum value rather than an error.
            Return CType(DataExecutionPrevention_SupportPolicy, DataExecutionPrevention_SupportPolicyEnum)
        End Get
        Set(ByVal value As DataExecutionPrevention_SupportPolicyEnum)
            ' The enum's underlying type is Byte, so CByte cannot overflow here.
            DataExecutionPrevention_SupportPolicy = CByte(value)
        End Set
    End Property
    ''' <summary>
    ''' These member values must match the raw policy numbers 0 to 3, because the AsEnum property
    ''' casts between them directly.
    ''' </summary>
    Public Enum DataExecutionPrevention_SupportPolicyEnum As Byte
        Always_Off = 0
        Always_On = 1
        Opt_In = 2
        Opt_Out = 3
    End Enum
    ''' <summary>
    ''' Debug
    ''' True, if the operating system is a Checked (Debug) Build.
    ''' </summary>
    Public Property Debug() As Boolean
        Get
            Return _Debug
        End Get
        Set(ByVal value As Boolean)
            _Debug = value
        End Set
    End Property
    ''' <summary>
    ''' EncryptionLevel
    ''' Level of encryption used by an operating system. A level of 128 indicates 128-bit encryption, for example.
    ''' </summary>
    Public Property EncryptionLevel() As UInt32
        Get
            Return _EncryptionLevel
        End Get
        Set(ByVal value As UInt32)
            _EncryptionLevel = value
        End Set
    End Property
    ''' <summary>
    ''' ForegroundApplicationBoost
    ''' Controls quantum length and variation for foreground applications.
    ''' </summary>
    Public Property ForegroundApplicationBoost() As Byte
        Get
            Return _ForegroundApplicationBoost
        End Get
        Set(ByVal value As Byte)
            _ForegroundApplicationBoost = value
        End Set
    End Property
    ''' <summary>
    ''' XmlIgnore keeps the raw Byte as the single serialized form, and keeps unnamed values from
    ''' breaking serialization.
    ''' </summary>
    <XmlIgnore()>
    Public Property ForegroundApplicationBoostAsEnum() As ForegroundApplicationBoostEnum
        Get
            ' There is no range check, so a raw value above 2 surfaces as an unnamed enum value.
            Return CType(ForegroundApplicationBoost, ForegroundApplicationBoostEnum)
        End Get
        Set(ByVal value As ForegroundApplicationBoostEnum)
            ForegroundApplicationBoost = CByte(value)
        End Set
    End Property
    ''' <summary>
    ''' The values 0 to 2 are cast directly to and from the raw Byte, so renumbering a member
    ''' changes what a stored byte means.
    ''' </summary>
    Public Enum ForegroundApplicationBoostEnum As Byte
        None = 0
        Minimum = 1
        Default_Maximum = 2
    End Enum
    ''' <summary>
    ''' LargeSystemCache
    ''' Chooses the memory optimization strategy for large system cache or application response time.
    ''' </summary>
    Public Property LargeSystemCache() As UInt32
        Get
            Return _LargeSystemCache
        End Get
        Set(ByVal value As UInt32)
            _LargeSystemCache = value
        End Set
    End Property
    ''' <summary>
    ''' XmlIgnore keeps the raw UInt32 as the only serialized form.
    ''' </summary>
    <XmlIgnore()>
    Public Property LargeSystemCacheAsEnum() As LargeSystemCacheEnum
        Get
            ' Any value other than 0 or 1 passes through as an unnamed enum value.
            Return CType(LargeSystemCache, LargeSystemCacheEnum)
        End Get
        Set(ByVal value As LargeSystemCacheEnum)
            LargeSystemCache = CUInt(value)
        End Set
    End Property
    Public Enum LargeSystemCacheEnum As UInt32
        Optimize_memory_for_applications = 0UI
        Optimize_memory_for_system_performance = 1UI
    End Enum
    ''' <summary>
    ''' Locale
    ''' Language identifier used by the operating system. See Locale ID Chart for a list of possible values.
    ''' </summary>
    Public Property Locale() As String
        Get
            Return _Locale
        End Get
        Set(ByVal value As String)
            _Locale = value
        End Set
    End Property
    ''' <summary>
    ''' Manufacturer
    ''' Name of the operating system's manufacturer. This property can be localized.
    ''' </summary>
    Public Property Manufacturer() As String
        Get
            Return _Manufacturer
        End Get
        Set(ByVal value As String)
            _Manufacturer = value
        End Set
    End Property
    ''' <summary>
    ''' MUILanguages
    ''' Indicates the list of official multilingual User Interface (UI) installed language packs on the Operating System Installation. For example, only the en-us language pack is installed representation this looks like MUILanguages = en-us. {MUI languages (language packs) are language-specific resources, with text strings specific to a language and other locale-specific data, contained within a language resource file that are installed into a single image of the system.} 
    ''' Multilingual User Interface (MUI) language packs (MUI languages) are language-specific resources containing text strings for user interface elements and the Windows Help system. These language-specific resources are included in a language resource file (satellite resource DLL) that can be installed on an image of the Windows operating system. After installing a language resource file, a user can display information on the user interface and help in the desired language. For more information about implementing the multilingual user interface in Window Vista, see Enabling a Multilingual User Interface. 
    ''' The Win32_OperatingSystem property is maintained on all client and server versions of Windows but is empty and will not have any value if no language packs are installed. This property uses Multilingual User Interface Pack Language Codes as values.
    ''' </summary>
    Public Property MUILanguages() As String()
        Get
            ' This returns the stored array itself, so a caller that edits its elements changes
            ' this record. The array is Nothing until it is set.
            Return _MUILanguages
        End Get
        Set(ByVal value As String())
            _MUILanguages = value
        End Set
    End Property
    ''' <summary>
    ''' OperatingSystemSKU
    ''' Operating system product suite SKU.
    ''' </summary>
    Public Property OperatingSystemSKU() As UInt32
        Get
            Return _OperatingSystemSKU
        End Get
        Set(ByVal value As UInt32)
            _OperatingSystemSKU = value
        End Set
    End Property
    ''' <summary>
    ''' XmlIgnore keeps the raw SKU number as the serialized form, so a SKU with no member here
    ''' still round-trips.
    ''' </summary>
    <XmlIgnore()>
    Public Property OperatingSystemSKUAsEnum() As OperatingSystemSKUEnum
        Get
            ' An SKU number above 25 has no member and comes back as an unnamed value. For
            ' example, 48 gives ToString "48".
            Return CType(OperatingSystemSKU, OperatingSystemSKUEnum)
        End Get
        Set(ByVal value As OperatingSystemSKUEnum)
            OperatingSystemSKU = CUInt(value)
        End Set
    End Property
    ''' <summary>
    ''' No member has an explicit value, so the members count up from Undefined = 0 to
    ''' Small_Business_Server_Premium_Edition = 25. Inserting or reordering a member shifts every
    ''' later number and changes how stored SKUs are read.
    ''' </summary>
    Public Enum OperatingSystemSKUEnum As UInt32
        Undefined
        Ultimate_Edition
        Home_Basic_Edition
        Home_Premium_Edition
        Enterprise_Edition
        Home_Basic_N_Edition
        Business_Edition
        Standard_Server_Edition
        Datacenter_Server_Edition
        Small_Business_Server_Edition
        Enterprise_Server_Edition
        Starter_Edition
        Datacenter_Server_Core_Edition
        Standard_Server_Core_Edition
        Enterprise_Server_Core_Edition
        Enterprise_Server_Edition_for_Itanium_Based_Systems
        Business_N_Edition
        Web_Server_Edition
        Cluster_Server_Edition
        Home_Server_Edition
        Storage_Express_Server_Edition
        Storage_Standard_Server_Edition
        Storage_Workgroup_Server_Edition
        Storage_Enterprise_Server_Edition
        Server_For_Small_Business_Edition
        Small_Business_Server_Premium_Edition
    End Enum
    ''' <summary>
    ''' Organization
    ''' Company name for the registered user of the operating system.
    ''' </summary>
    Public Property Organization() As String
        Get
            Return _Organization
        End Get
        Set(ByVal value As String)
            _Organization = value
        End Set
    End Property
    ''' <summary>
    ''' OSArchitecture
    ''' Architecture of the operating system as opposed to the processor. This can be localized. Values include 32-bit and 64-bit.
    ''' </summary>
    Public Property OSArchitecture() As String
        Get
            Return _OSArchitecture
        End Get
        Set(ByVal value As String)
            _OSArchitecture = value
        End Set
    End Property
    ''' <summary>
    ''' OSLanguage
    ''' Language version of the operating system installed. The following table lists possible values.
    ''' </summary>
    Public Property OSLanguage() As UInt32
        Get
            Return _OSLanguage
        End Get
        Set(ByVal value As UInt32)
            _OSLanguage = value
        End Set
    End Property
    ''' <summary>
    ''' XmlIgnore keeps the raw language number as the serialized form, so languages missing from
    ''' the enum still serialize.
    ''' </summary>
    <XmlIgnore()>
    Public Property OSLanguageAsEnum() As OSLanguageEnum
        Get
            ' A language number with no member passes through unnamed, and ToString then gives
            ' digits instead of a name.
            Return CType(OSLanguage, OSLanguageEnum)
        End Get
        Set(ByVal value As OSLanguageEnum)
            OSLanguage = CUInt(value)
        End Set
    End Property
    ''' <summary>
    ''' Most of these are Windows locale IDs. The low 10 bits hold the primary language and the bits
    ''' above hold the sublanguage. For example, &amp;H409 is primary &amp;H09 with sublanguage 1,
    ''' and &amp;H809 is the same primary with sublanguage 2. The first three entries carry a
    ''' primary language only.
    ''' </summary>
    Public Enum OSLanguageEnum As UInt32
        Arabic = &H1UI
        Chinese_Simplified_China = &H4UI
        English = &H9UI
        Arabic_Saudi_Arabia = &H401UI
        Bulgarian = &H402UI
        Catalan = &H403UI
        Chinese_Traditional_Taiwan = &H404UI
        Czech = &H405UI
        Danish = &H406UI
        German_Germany = &H407UI
        Greek = &H408UI
        English_United_States = &H409UI
        Spanish_Traditional_Sort = &H40AUI
        Finnish = &H40BUI
        French_France = &H40CUI
        Hebrew = &H40DUI
        Hungarian = &H40EUI
        Icelandic = &H40FUI
        Italian_Italy = &H410UI
        Japanese = &H411UI
        Korean = &H412UI
        Dutch_Netherlands = &H413UI
        Norwegian_Bokmal = &H414UI
        Polish = &H415UI
        Portuguese_Brazil = &H416UI
        Rhaeto_Romanic = &H417UI
        Romanian = &H418UI
        Russian = &H419UI
        Croatian = &H41AUI
        Slovak = &H41BUI
        Albanian = &H41CUI
        Swedish = &H41DUI
        Thai = &H41EUI
        Turkish = &H41FUI
        Urdu = &H420UI
        Indonesian = &H421UI
        Ukrainian = &H422UI
        Belarusian = &H423UI
        Slovenian = &H424UI
        Estonian = &H425UI
        Latvian = &H426UI
        Lithuanian = &H427UI
        Persian = &H429UI
        Vietnamese = &H42AUI
        Basque_Basque_Basque = &H42DUI
        Serbian = &H42EUI
        Macedonian_FYROM = &H42FUI
        Sutu = &H430UI
        Tsonga = &H431UI
        Tswana = &H432UI
        Xhosa = &H434UI
        Zulu = &H435UI
        Afrikaans = &H436UI
        Faeroese = &H438UI
        Hindi = &H439UI
        Maltese = &H43AUI
        Scottish_Gaelic_United_Kingdom = &H43CUI
        Yiddish = &H43DUI
        Malay_Malaysia = &H43EUI
        Arabic_Iraq = &H801UI
        Chinese_Simplified_PRC = &H804UI
        German_Switzerland = &H807UI
        English_United_Kingdom = &H809UI
        Spanish_Mexico = &H80AUI
        French_Belgium = &H80CUI
        Italian_Switzerland = &H810UI
        Dutch_Belgium = &H813UI
        Norwegian_Nynorsk = &H814UI
        Portuguese_Portugal = &H816UI
        Romanian_Moldova = &H818UI
        Russian_Moldova = &H819UI
        Serbian_Latin = &H81AUI
        Swedish_Finland = &H81DUI
        Arabic_Egypt = &HC01UI
        Chinese_Traditional_Hong_Kong_SAR = &HC04UI
        German_Austria = &HC07UI
        English_Australia = &HC09UI
        Spanish_International_Sort = &HC0AUI
        French_Canada = &HC0CUI
        Serbian_Cyrillic = &HC1AUI
        Arabic_Libya = &H1001UI
        Chinese_Simplified_Singapore = &H1004UI
        German_Luxembourg = &H1007UI
        English_Canada = &H1009UI
        Spanish_Guatemala = &H100AUI
        French_Switzerland = &H100CUI
        Arabic_Algeria = &H1401UI
        German_Liechtenstein = &H1407UI
        English_New_Zealand = &H1409UI
        Spanish_Costa_Rica = &H140AUI
        French_Luxembourg = &H140CUI
        Arabic_Morocco = &H1801UI
        English_Ireland = &H1809UI
        Spanish_Panama = &H180AUI
        Arabic_Tunisia = &H1C01UI
        English_South_Africa = &H1C09UI
        Spanish_Dominican_Republic = &H1C0AUI
        Arabic_Oman = &H2001UI
        English_Jamaica = &H2009UI
        Spanish_Venezuela = &H200AUI
        Arabic_Yemen = &H2401UI
        Spanish_Colombia = &H240AUI
        Arabic_Syria = &H2801UI
        English_Belize = &H2809UI
        Spanish_Peru = &H280AUI
        Arabic_Jordan = &H2C01UI
        English_Trinidad = &H2C09UI
        Spanish_Argentina = &H2C0AUI
        Arabic_Lebanon = &H3001UI
        Spanish_Ecuador = &H300AUI
        Arabic_Kuwait = &H3401UI
        Spanish_Chile = &H340AUI
        Arabic_UAE = &H3801UI
        Spanish_Uruguay = &H380AUI
        Arabic_Bahrain = &H3C01UI
        Spanish_Paraguay = &H3C0AUI
        Arabic_Qatar = &H4001UI
        Spanish_Bolivia = &H400AUI
        Spanish_El_Salvador = &H440AUI
        Spanish_Honduras = &H480AUI
        Spanish_Nicaragua = &H4C0AUI
        Spanish_Puerto_Rico = &H500AUI
    End Enum
    ''' <summary>
    ''' OSProductSuite
    ''' Installed and licensed system product additions to the operating system currently running on this computer. This is a bit mask.
    ''' </summary>
    Public Property OSProductSuite() As UInt32
        Get
            Return _OSProductSuite
        End Get
        Set(ByVal value As UInt32)
            _OSProductSuite = value
        End Set
    End Property
    ''' <summary>
    ''' XmlIgnore keeps the raw mask as the serialized form. A combined mask has no single member,
    ''' and XmlSerializer would reject it.
    ''' </summary>
    <XmlIgnore()>
    Public Property OSProductSuiteAsEnum() As OSProductSuiteEnum
        Get
            ' This is a bit mask, but the enum has no Flags attribute, so a value such as 3 (1 Or
            ' 2) comes back as an unnamed value. Test single bits with And instead of comparing
            ' with one member.
            Return CType(OSProductSuite, OSProductSuiteEnum)
        End Get
        Set(ByVal value As OSProductSuiteEnum)
            OSProductSuite = CUInt(value)
        End Set
    End Property
    ''' <summary>
    ''' Each member is a single bit, and each name is its own decimal value. There are no members
    ''' for 2048 or 4096.
    ''' </summary>
    Public Enum OSProductSuiteEnum As UInt32
        _1 = 1UI
        _2 = 2UI
        _4 = 4UI
        _8 = 8UI
        _16 = &H10UI
        _32 = &H20UI
        _64 = &H40UI
        _128 = &H80UI
        _256 = &H100UI
        _512 = &H200UI
        _1024 = &H400UI
        _8192 = &H2000UI
        _16384 = &H4000UI
    End Enum
    ''' <summary>
    ''' PAEEnabled
    ''' True, if a system running on an x86 processor has Physical Address Extensions (PAE) enabled. PAE enables applications to address more than 4 gigabytes (GB) of physical memory.
    ''' </summary>
    Public Property PAEEnabled() As Boolean
        Get
            Return _PAEEnabled
        End Get
        Set(ByVal value As Boolean)
            _PAEEnabled = value
        End Set
    End Property
    ''' <summary>
    ''' PlusProductID
    ''' Identifier for a specific Plus! pack installation. This property is set only for Windows 98.
    ''' </summary>
    Public Property PlusProductID() As String
        Get
            Return _PlusProductID
        End Get
        Set(ByVal value As String)
            _PlusProductID = value
        End Set
    End Property
    ''' <summary>
    ''' PlusVersionNumber
    ''' Version number of Plus! pack installation. This is a string of the form major version.minor version. This property is set only for Windows 98.
    ''' </summary>
    Public Property PlusVersionNumber() As String
        Get
            Return _PlusVersionNumber
        End Get
        Set(ByVal value As String)
            _PlusVersionNumber = value
        End Set
    End Property
    ''' <summary>
    ''' PortableOperatingSystem
    ''' True if this is a portable operating system.
    ''' </summary>
    Public Property PortableOperatingSystem() As Boolean
        Get
            Return _PortableOperatingSystem
        End Get
        Set(ByVal value As Boolean)
            _PortableOperatingSystem = value
        End Set
    End Property
    ''' <summary>
    ''' Primary
    ''' True, if this is the primary operating system. {Only one of the Win32_OperatingSystemObjects in a system has a value of TRUE — the “Primary” operating system.} 
    ''' If there are multiple operating systems on a system, the primary operating system is often configured not to start automatically. In most cases, only the primary operating system appears in this class.
    ''' Multiple instances of Win32_OperatingSystem can occur when multiple operating systems are present on the system. 
    ''' In all cases only one boot partition is running at any given point in time, so only one instance of Win32_OperatingSystem represents an actual system that is running. 
    ''' The remaining instances are either hybernating or are present on the hard disk and are not running. Current statistics can only be obtained from the single instance of 
    ''' Win32_OperatingSystem that has the Primary property set to TRUE.
    ''' </summary>
    Public Property Primary() As Boolean
        Get
            Return _Primary
        End Get
        Set(ByVal value As Boolean)
            _Primary = value
        End Set
    End Property
    ''' <summary>
    ''' ProductType
    ''' Additional system information for a Windows operating system.
    ''' This value
    ''' Represents
    ''' 1
    ''' The computer is running as a workstation.
    ''' 2
    ''' The computer is running as a domain controller.
    ''' 3
    ''' The computer is running as a server.
    ''' </summary>
    Public Property ProductType() As UInt32
        Get
            Return _ProductType
        End Get
        Set(ByVal value As UInt32)
            _ProductType = value
        End Set
    End Property
    ''' <summary>
    ''' XmlIgnore keeps the raw number as the serialized form.
    ''' </summary>
    <XmlIgnore()>
    Public Property ProductTypeAsEnum() As ProductTypeEnum
        Get
            ' The enum has no member for 0, so an instance whose ProductType was never set reads
            ' as an unnamed value 0 here.
            Return CType(ProductType, ProductTypeEnum)
        End Get
        Set(ByVal value As ProductTypeEnum)
            ProductType = CUInt(value)
        End Set
    End Property
    ''' <summary>
    ''' These values must equal the raw ProductType numbers 1 to 3, because the conversion is a
    ''' direct cast.
    ''' </summary>
    Public Enum ProductTypeEnum As UInt32
        Work_Station = 1UI
        Domain_Controller = 2UI
        Server = 3UI
    End Enum
    ''' <summary>
    ''' RegisteredUser
    ''' Name of the registered user of the operating system.
    ''' </summary>
    Public Property RegisteredUser() As String
        Get
            Return _RegisteredUser
        End Get
        Set(ByVal value As String)
            _RegisteredUser = value
        End Set
    End Property
    ''' <summary>
    ''' SerialNumber
    ''' Product serial number for the operating system. This can be localized.
    ''' </summary>
    Public Property SerialNumber() As String
        Get
            Return _SerialNumber
        End Get
        Set(ByVal value As String)
            _SerialNumber = value
        End Set
    End Property
    ''' <summary>
    ''' ServicePackMajorVersion
    ''' Major version number of the service pack installed on the computer system. If no service pack has been installed, the value is 0 (zero).
    ''' </summary>
    Public Property ServicePackMajorVersion() As UInt16
        Get
            Return _ServicePackMajorVersion
        End Get
        Set(ByVal value As UInt16)
            _ServicePackMajorVersion = value
        End Set
    End Property
    ''' <summary>
    ''' ServicePackMinorVersion
    ''' Minor version number of the service pack installed on the computer system. If no service pack has been installed, the value is 0 (zero).
    ''' </summary>
    Public Property ServicePackMinorVersion() As UInt16
        Get
            Return _ServicePackMinorVersion
        End Get
        Set(ByVal value As UInt16)
            _ServicePackMinorVersion = value
        End Set
    End Property
    ''' <summary>
    ''' SuiteMask
    ''' Information that is being stored about an operating system. This number is a bit mask describing which product suites are installed on the system.
    ''' </summary>
    Public Property SuiteMask() As UInt32
        Get
            Return _SuiteMask
        End Get
        Set(ByVal value As UInt32)
            _SuiteMask = value
        End Set
    End Property
    ''' <summary>
    ''' XmlIgnore keeps the raw mask as the serialized form, and unnamed combinations cannot break
    ''' it.
    ''' </summary>
    <XmlIgnore()>
    Public Property SuiteMaskAsEnum() As SuiteMaskEnum
        Get
            ' This is a bit mask, but the enum has no Flags attribute, so a mask such as 3
            ' (Small_Business Or Enterprise) has no name. Test single bits with And.
            Return CType(SuiteMask, SuiteMaskEnum)
        End Get
        Set(ByVal value As SuiteMaskEnum)
            SuiteMask = CUInt(value)
        End Set
    End Property
    ''' <summary>
    ''' Each member is one bit, from 1 up to 1024. Combinations are built with Or and have no member
    ''' of their own.
    ''' </summary>
    Public Enum SuiteMaskEnum As UInt32
        Small_Business = 1UI
        Enterprise = 2UI
        BackOffice = 4UI
        Communications = 8UI
        Terminal = 16UI
        Small_Business_Restricted = 32UI
        Embedded_NT = 64UI
        Data_Center = 128UI
        Single_User = 256UI
        Personal = 512UI
        Blade = 1024UI
    End Enum
    ''' <summary>
    ''' SystemDevice
    ''' Name of the physical disk drive from which the Windows operating system is booted.
    ''' </summary>
    Public Property SystemDevice() As String
        Get
            Return _SystemDevice
        End Get
        Set(ByVal value As String)
            _SystemDevice = value
        End Set
    End Property
    ''' <summary>
    ''' SystemDirectory
    ''' System directory of the computer system. This is typically c:\windows\system32.
    ''' </summary>
    Public Property SystemDirectory() As String
        Get
            Return _SystemDirectory
        End Get
        Set(ByVal value As String)
            _SystemDirectory = value
        End Set
    End Property
    ''' <summary>
    ''' SystemDrive
    ''' Name of the drive that contains the operating system. This value exists as a convenience; it contains the same information as the SystemDirectory property.
    ''' </summary>
    Public Property SystemDrive() As String
        Get
            Return _SystemDrive
        End Get
        Set(ByVal value As String)
            _SystemDrive = value
        End Set
    End Property
    ''' <summary>
    ''' WindowsDirectory
    ''' Windows directory of the computer system. This is typically c:\windows.
    ''' </summary>
    Public Property WindowsDirectory() As String
        Get
            Return _WindowsDirectory
        End Get
        Set(ByVal value As String)
            _WindowsDirectory = value
        End Set
    End Property
#End Region

#Region "Member Variables"
    ''' <summary>
    ''' Class-level Dim fields are private, so XmlSerializer ignores them and works only through the
    ''' public properties. Unset strings and the array stay Nothing, and unset numbers and Booleans
    ''' stay 0 or False. An unfilled ServicePackMajorVersion of 0 therefore looks the same as "no
    ''' service pack".
    ''' </summary>
    Dim _BootDevice As String
    Dim _BuildNumber As String
    Dim _BuildType As String
    Dim _CodeSet As String
    Dim _CountryCode As String
    Dim _CSDVersion As String
    Dim _DataExecutionPrevention_32BitApplications As Boolean
    Dim _DataExecutionPrevention_Available As Boolean
    Dim _DataExecutionPrevention_Drivers As Boolean
    Dim _DataExecutionPrevention_SupportPolicy As Byte
    Dim _Debug As Boolean
    Dim _EncryptionLevel As UInt32
    Dim _ForegroundApplicationBoost As Byte
    Dim _LargeSystemCache As UInt32
    Dim _Locale As String
    Dim _Manufacturer As String
    Dim _MUILanguages As String()
    Dim _OperatingSystemSKU As UInt32
    Dim _Organization As String
    Dim _OSArchitecture As String
    Dim _OSLanguage As UInt32
    Dim _OSProductSuite As UInt32
    Dim _PAEEnabled As Boolean
    Dim _PlusProductID As String
    Dim _PlusVersionNumber As String
    Dim _PortableOperatingSystem As Boolean
    Dim _Primary As Boolean
    Dim _ProductType As UInt32
    Dim _RegisteredUser As String
    Dim _SerialNumber As String
    Dim _ServicePackMajorVersion As UInt16
    Dim _ServicePackMinorVersion As UInt16
    Dim _SuiteMask As UInt32
    Dim _SystemDevice As String
    Dim _SystemDirectory As String
    Dim _SystemDrive As String
    Dim _WindowsDirectory As String
#End Region

End Class
