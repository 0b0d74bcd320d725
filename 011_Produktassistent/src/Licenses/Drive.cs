/*
 * Holds one drive's name, volume name, type, serial number, size and dongle id, all stored as
 * strings.
 */
using System.IO;

namespace Produktassistent.Licenses
{
    public class Drive
    {
        public string Name { get; set; }
        public string VolumeName { get; set; }
        public string DriveType { get; set; }
        public string VolumeSerialNumber { get; set; }
        public string Size { get; set; }
        public string DongleId { get; set; }
    }
}
