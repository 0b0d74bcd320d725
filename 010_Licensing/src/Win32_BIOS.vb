Imports System.Management

''' <summary>
''' Public members use unsigned types such as UShort, which are not CLS-compliant. The attribute
''' declares this.
''' </summary>
<CLSCompliant(False)>
Public Class Win32_BIOS
	Inherits CIM_BIOSElement

	''' <summary>
	''' XmlSerializer needs a public parameterless constructor to rebuild this object. All
	''' properties stay at their defaults, and BiosCharacteristics stays Nothing.
	''' </summary>
	Public Sub New()
	End Sub

	''' <summary>
	''' Passes this instance, the WMI object and the Win32_BIOS class tag to the shared helper,
	''' which fills the properties.
	''' </summary>
	Public Sub New(ManagementObject As ManagementObject)
		Win32_ManagementObjectHelper.CreateWin32Instance(Me, ManagementObject, Win32_ManagementObjectHelper.Win32ClassEnum.Win32_BIOS)
	End Sub

	''' <summary>
	''' Array of BIOS characteristics supported by the System as defined by the System BIOS Characteristics from the BIOS Reference Specification.
	''' </summary>
	Public Property BiosCharacteristics As UShort()
	''' <summary>
	''' Excluded from XML so the characteristics are saved once, as the UShort array.
	''' </summary>
	<Xml.Serialization.XmlIgnore>
	Public Property BiosCharacteristicsAsEnum As BiosCharacteristicsEnum()
		Get
			' Builds a new array on each read, so changing an element of the result does not
			' change BiosCharacteristics; assign the whole array back instead. Select throws
			' ArgumentNullException when BiosCharacteristics is Nothing, as it is after the
			' parameterless constructor.
			Return BiosCharacteristics.Select(Function(b) CType(b, BiosCharacteristicsEnum)).ToArray
		End Get
		Set(value As BiosCharacteristicsEnum())
			' Assigning Nothing throws ArgumentNullException, so assign an empty array to clear
			' the list. The values are copied into a new UShort array.
			BiosCharacteristics = value.Select(Function(b) CType(b, UShort)).ToArray
		End Set
	End Property

	''' <summary>
	''' Manufacturer's version of the System BIOS. On many computers, there can be more than one string. Values of this property are parsed from the data provided by the call to GetSystemFirmwareTable with the 'RSMB' signature.
	''' </summary>
	Public Property BIOSVersion As String()

	''' <summary>
	''' Name of the current BIOS language.
	''' </summary>
	Public Property CurrentLanguage As String

	''' <summary>
	''' Number of languages available for installation on this system. Some Basic Input/Output System (BIOS) may allow several languages to be installed.
	''' </summary>
	Public Property InstallableLanguages As UShort

	''' <summary>
	''' Array of names of available BIOS-installable languages.
	''' </summary>
	Public Property ListOfLanguages As String()

	''' <summary>
	''' Release date of the Windows BIOS in the Coordinated Universal Time (UTC) DATETIME format. This value is translated from the WMI _CURRENT of the Windows Registry, and is contained in HARDWARE\DESCRIPTION\System.
	''' </summary>
	Public Property ReleaseDate As String

	''' <summary>
	''' Manufacturer BIOS Version as obtained by SMBIOS. On many computers, there may be more than one string.
	''' </summary>
	Public Property SMBIOSBIOSVersion As String

	''' <summary>
	''' Major release of the System Management BIOS Reference Specification (SMBIOS) implemented by this BIOS. Values of this property are parsed from the data provided by the call to GetSystemFirmwareTable with the 'RSMB' signature.
	''' </summary>
	Public Property SMBIOSMajorVersion As UShort

	''' <summary>
	''' Minor release of the System Management BIOS Reference Specification (SMBIOS) implemented by this BIOS. Values of this property are parsed from the data provided by the call to GetSystemFirmwareTable with the 'RSMB' signature.
	''' </summary>
	Public Property SMBIOSMinorVersion As UShort

	''' <summary>
	''' If TRUE, the System Management BIOS Reference Specification (SMBIOS) Table is contained in the ROM for this computer.
	''' Values of this property are parsed from the data provided by the call to GetSystemFirmwareTable with the 'RSMB' signature.
	''' </summary>
	Public Property SMBIOSPresent As Boolean

#Region "Subclasses"
	''' <summary>
	''' Each member's number is the code stored in BiosCharacteristics. A code above 39 converts
	''' without error and shows as the bare number.
	''' </summary>
	Public Enum BiosCharacteristicsEnum As UShort
		Reserved_0 = 0
		Reserved_1 = 1
		Unknown = 2
		BIOS_Characteristics_Not_upported = 3
		ISA_Is_Supported = 4
		MCA_Is_Supported = 5
		EISA_Is_Supported = 6
		PCI_Is_Supported = 7
		PC_Card_PCMCIA_Is_Supported = 8
		Plug_and_Play_Is_Supported = 9
		APM_Is_Supported = 10
		BIOS_is_Upgradable_Flash = 11
		BIOS_shadowing_Is_Allowed = 12
		VL_VESA_Is_Supported = 13
		ESCD_Support_Is_Available = 14
		Boot_From_CD_Is_Supported = 15
		Selectable_Boot_Is_Supported = 16
		BIOS_ROM_Is_Socketed = 17
		Boot_From_PC_Card_PCMCIA_Is_Supported = 18
		EDD_Enhanced_Disk_Drive_Specification_Is_Supported = 19
		Int_13h_Japanese_Floppy_for_NEC_9800_1_2mb_3_5_1k_Bytes_Sector_360_RPM_Is_Supported = 20
		Int_13h_Japanese_Floppy_for_Toshiba_1_2mb_3_5_360_RPM_Is_Supported = 21
		Int_13h_5_25_360_KB_Floppy_Services_Are_Supported = 22
		Int_13h_5_25_1_2MB_Floppy_Services_Are_Supported = 23
		Int_13h_3_5_720_KB_Floppy_Services_Are_Supported = 24
		Int_13h_3_5_2_88_MB_Floppy_Services_Are_Supported = 25
		Int_5h_Print_Screen_Service_Is_Supported = 26
		Int_9h_8042_Keyboard_services_Are_Supported = 27
		Int_14h_Serial_Services_Are_Supported = 28
		Int_17h_Printer_Services_Are_Supported = 29
		Int_10h_CGA_Mono_Video_Services_Are_Supported = 30
		NEC_PC_98 = 31
		ACPI_Is_Supported = 32
		USB_Legacy_Is_Supported = 33
		AGP_Is_Supported = 34
		I2O_boot_Is_Supported = 35
		LS_120_boot_Is_Supported = 36
		ATAPI_ZIP_Drive_boot_Is_Supported = 37
		IEEE1394_boot_Is_Supported = 38
		Smart_Battery_Is_Supported = 39
	End Enum
#End Region
End Class
