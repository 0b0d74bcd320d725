using System.Collections.Generic;
using Licensing;
using Produktassistent.Licenses;

namespace Produktassistent.Factories
{
  /// <summary> Creates a list of all logical drives found on a system.</summary>
  public class DriveListProvider : IDriveListProvider
  {
    /// <summary>Creates a list of all logical drives found on a system.</summary>
    /// <returns>An <see cref="IList{Drive}" /> instance.</returns>
    public IList<Drive> GetDrives()
    {
      // Drive order follows the order of the WMI query result.
      var wmiWin32_LogicalDisks = WMI.GetAllManagementObjects<Win32_LogicalDisk>();
      var drives = new List<Drive>();

      foreach (var win32LogicalDisk in wmiWin32_LogicalDisks)
      {
        drives.Add(new Drive()
                   {
                     Name = win32LogicalDisk.Name,
                     VolumeName = win32LogicalDisk.VolumeName,
                     DriveType = win32LogicalDisk.DriveTypeAsEnum.ToString(),
                     VolumeSerialNumber = win32LogicalDisk.VolumeSerialNumber,
                     Size = win32LogicalDisk.Size.ToString(),
                     DongleId = Laufwerksnummern.CalcDongleNummer(win32LogicalDisk)
                   });
      }

      return drives;
    }
  }
}
