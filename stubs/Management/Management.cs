// Stand-in for System.Management (WMI), which Mono does not implement: it answers the WMI
// classes the suite queries (Win32_LogicalDisk, Win32_Processor, Win32_Product) from this
// machine's real facts (mounted drives, /proc/cpuinfo, the installed Debian packages), with
// only the members the suite calls. Other classes answer no instances.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;

namespace System.Management
{
    /// <summary>
    /// These members number from zero upward, unlike System.Management, where each CimType has its
    /// CIM value (String 8, Boolean 11, UInt32 19, DateTime 101), so casts to or from numbers
    /// differ.
    /// </summary>
    public enum CimType
    {
        Boolean,
        String,
        UInt16,
        UInt32,
        UInt64,
        DateTime
    }

    public class PropertyData
    {
        internal PropertyData(string name, object value, CimType type)
        {
            Name = name;
            Value = value;
            Type = type;
        }

        public string Name { get; }
        public object Value { get; }
        public CimType Type { get; }
    }

    public class ManagementPath
    {
        internal ManagementPath(string className) { ClassName = className; }
        public string ClassName { get; }
    }

    public class ManagementBaseObject
    {
        internal ManagementBaseObject(string className, List<PropertyData> properties)
        {
            ClassName = className;
            Properties = properties;
        }

        internal string ClassName { get; }
        public IEnumerable<PropertyData> Properties { get; }

        /// <summary>
        /// A name no property has makes First throw InvalidOperationException here, where
        /// System.Management throws a ManagementException (Not found).
        /// </summary>
        public object this[string propertyName] =>
            Properties.First(p => string.Equals(p.Name, propertyName, StringComparison.OrdinalIgnoreCase)).Value;
    }

    public class ManagementObject : ManagementBaseObject
    {
        internal ManagementObject(string className, List<PropertyData> properties) : base(className, properties) { }

        public ManagementPath Path => new ManagementPath(ClassName);

        public object InvokeMethod(string methodName, object[] args)
        {
            // Every call throws here, whatever the method; the real class runs the WMI method on
            // the instance and returns its result.
            throw new NotSupportedException($"The WMI method {ClassName}.{methodName} is not available on this machine.");
        }
    }

    public class ManagementObjectCollection : IEnumerable<ManagementBaseObject>
    {
        private readonly List<ManagementBaseObject> _items;
        internal ManagementObjectCollection(IEnumerable<ManagementBaseObject> items) { _items = items.ToList(); }
        public IEnumerator<ManagementBaseObject> GetEnumerator() => _items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => _items.GetEnumerator();
    }

    public class ManagementClass : IDisposable
    {
        private readonly string _className;
        public ManagementClass(string className) { _className = className; }
        public ManagementObjectCollection GetInstances() => new ManagementObjectCollection(MachineFacts.Instances(_className));
        public void Dispose() { }
    }

    /// <summary>
    /// Runs "select * from Class [where Property like|= 'value']" over the machine's facts.
    /// </summary>
    public class ManagementObjectSearcher : IDisposable
    {
        private static readonly Regex Query = new Regex(
            @"^\s*select\s+\*\s+from\s+(\w+)(?:\s+where\s+(\w+)\s+(like|=)\s+'((?:[^'\\]|\\.)*)')?\s*$",
            RegexOptions.IgnoreCase);

        private readonly string _query;
        public ManagementObjectSearcher(string queryString) { _query = queryString; }

        public ManagementObjectCollection Get()
        {
            var match = Query.Match(_query);
            // Only a bare select * with at most one like or = condition is understood; anything
            // else (named columns, and, or) throws NotSupportedException here, where WMI would run
            // it or report an invalid query.
            if (!match.Success)
                throw new NotSupportedException($"WQL query not understood: {_query}");
            IEnumerable<ManagementObject> instances = MachineFacts.Instances(match.Groups[1].Value);
            if (match.Groups[2].Success)
            {
                var property = match.Groups[2].Value;
                var value = Regex.Replace(match.Groups[4].Value, @"\\(.)", "$1");
                var pattern = match.Groups[3].Value == "="
                    ? "^" + Regex.Escape(value) + "$"
                    : "^" + Regex.Escape(value).Replace("%", ".*").Replace("_", ".") + "$";
                instances = instances.Where(o => Regex.IsMatch(Convert.ToString(o[property], CultureInfo.InvariantCulture) ?? "", pattern, RegexOptions.IgnoreCase));
            }
            return new ManagementObjectCollection(instances);
        }

        public void Dispose() { }
    }

    public static class ManagementDateTimeConverter
    {
        /// <summary>Reads a DMTF date (yyyyMMddHHmmss.ffffff+UUU, the offset in minutes).</summary>
        public static DateTime ToDateTime(string dmtfDate)
        {
            var local = DateTime.ParseExact(dmtfDate.Substring(0, 21), "yyyyMMddHHmmss.ffffff", CultureInfo.InvariantCulture);
            var offset = int.Parse(dmtfDate.Substring(21), CultureInfo.InvariantCulture);
            return new DateTimeOffset(local, TimeSpan.FromMinutes(offset)).LocalDateTime;
        }
    }

    internal static class MachineFacts
    {
        public static IEnumerable<ManagementObject> Instances(string className)
        {
            switch (className.ToLowerInvariant())
            {
                case "win32_logicaldisk": return LogicalDisks();
                case "win32_processor": return Processors();
                case "win32_product": return Products();
                // An unknown class gives no instances here, where WMI throws a ManagementException
                // (Invalid class).
                default: return Enumerable.Empty<ManagementObject>();
            }
        }

        private static IEnumerable<ManagementObject> LogicalDisks()
        {
            var uuids = VolumeIds();
            var devices = File.Exists("/proc/mounts")
                ? File.ReadAllLines("/proc/mounts").Select(l => l.Split(' ')).Where(p => p.Length > 1)
                      .GroupBy(p => p[1]).ToDictionary(g => g.Key, g => g.First()[0])
                : new Dictionary<string, string>();
            foreach (var drive in DriveInfo.GetDrives())
            {
                uint driveType;
                switch (drive.DriveType)
                {
                    case DriveType.Removable: driveType = 2; break;
                    case DriveType.Fixed: driveType = 3; break;
                    case DriveType.Network: driveType = 4; break;
                    case DriveType.CDRom: driveType = 5; break;
                    default: continue;
                }
                // Drives of other types and drives that are not ready are left out here, unlike
                // WMI, which lists RAM disks as DriveType 6 and an empty CD drive with no size.
                if (!drive.IsReady || drive.TotalSize <= 0)
                    continue;
                devices.TryGetValue(drive.Name.TrimEnd('/').Length == 0 ? "/" : drive.Name.TrimEnd('/'), out var device);
                uuids.TryGetValue(device ?? "", out var serial);
                // DeviceID and Name are the mount point, such as /, where WMI gives a drive letter
                // and colon, such as C:.
                yield return new ManagementObject("Win32_LogicalDisk", new List<PropertyData>
                {
                    new PropertyData("DeviceID", drive.Name, CimType.String),
                    new PropertyData("Name", drive.Name, CimType.String),
                    new PropertyData("VolumeName", drive.VolumeLabel, CimType.String),
                    new PropertyData("DriveType", driveType, CimType.UInt32),
                    new PropertyData("FileSystem", drive.DriveFormat, CimType.String),
                    new PropertyData("Size", (ulong)drive.TotalSize, CimType.UInt64),
                    new PropertyData("VolumeSerialNumber", serial ?? "", CimType.String)
                });
            }
        }

        /// <summary>
        /// Device path to a volume serial in Windows' form: the first eight hex digits of the
        /// file system's UUID.
        /// </summary>
        private static Dictionary<string, string> VolumeIds()
        {
            var result = new Dictionary<string, string>();
            const string byUuid = "/dev/disk/by-uuid";
            if (!Directory.Exists(byUuid))
                return result;
            foreach (var link in Directory.GetFiles(byUuid))
            {
                var buffer = new System.Text.StringBuilder(4096);
                var length = readlink(link, buffer, buffer.Capacity);
                if (length <= 0)
                    continue;
                var target = System.IO.Path.GetFullPath(System.IO.Path.Combine(byUuid, buffer.ToString(0, length)));
                var hex = System.IO.Path.GetFileName(link).Replace("-", "").ToUpperInvariant();
                if (hex.Length >= 8)
                    result[target] = hex.Substring(0, 8);
            }
            return result;
        }

        [System.Runtime.InteropServices.DllImport("libc", SetLastError = true)]
        private static extern int readlink(string path, System.Text.StringBuilder buffer, int size);

        private static IEnumerable<ManagementObject> Processors()
        {
            if (!File.Exists("/proc/cpuinfo"))
                yield break;
            var blocks = File.ReadAllText("/proc/cpuinfo").Split(new[] { "\n\n" }, StringSplitOptions.RemoveEmptyEntries)
                .Select(b => b.Split('\n').Select(l => l.Split(new[] { ':' }, 2)).Where(p => p.Length == 2)
                    .GroupBy(p => p[0].Trim()).ToDictionary(g => g.Key, g => g.First()[1].Trim()))
                .Where(b => b.ContainsKey("processor")).ToList();
            foreach (var socket in blocks.GroupBy(b => b.TryGetValue("physical id", out var id) ? id : "0"))
            {
                var cpu = socket.First();
                string Get(string key) => cpu.TryGetValue(key, out var v) ? v : "";
                uint.TryParse(Get("cpu cores"), out var cores);
                yield return new ManagementObject("Win32_Processor", new List<PropertyData>
                {
                    new PropertyData("DeviceID", "CPU" + socket.Key, CimType.String),
                    new PropertyData("Name", Get("model name"), CimType.String),
                    new PropertyData("Manufacturer", Get("vendor_id"), CimType.String),
                    new PropertyData("NumberOfCores", cores == 0 ? (uint)socket.Count() : cores, CimType.UInt32),
                    new PropertyData("NumberOfLogicalProcessors", (uint)socket.Count(), CimType.UInt32),
                    new PropertyData("ProcessorId", ProcessorId(cpu), CimType.String)
                });
            }
        }

        /// <summary>
        /// Windows writes the CPUID feature bits (EDX of leaf 1) and the signature (EAX of leaf 1)
        /// as sixteen hex digits; both are rebuilt from /proc/cpuinfo.
        /// </summary>
        private static string ProcessorId(Dictionary<string, string> cpu)
        {
            int Number(string key) => cpu.TryGetValue(key, out var v) && int.TryParse(v, out var n) ? n : 0;
            int family = Number("cpu family"), model = Number("model"), stepping = Number("stepping");
            uint eax = (uint)stepping | (uint)(model & 0xF) << 4 | (uint)(Math.Min(family, 0xF) << 8)
                       | (uint)(model >> 4) << 16 | (uint)(Math.Max(family - 0xF, 0) << 20);
            var bits = new[] { "fpu", "vme", "de", "pse", "tsc", "msr", "pae", "mce", "cx8", "apic", null, "sep", "mtrr",
                               "pge", "mca", "cmov", "pat", "pse36", null, "clflush", null, null, null, "mmx", "fxsr",
                               "sse", "sse2", null, "ht" };
            var flags = new HashSet<string>((cpu.TryGetValue("flags", out var f) ? f : "").Split(' '));
            uint edx = 0;
            for (var i = 0; i < bits.Length; i++)
                if (bits[i] != null && flags.Contains(bits[i]))
                    edx |= 1u << i;
            return $"{edx:X8}{eax:X8}";
        }

        /// <summary>The installed Debian packages stand for the installed products.</summary>
        private static IEnumerable<ManagementObject> Products()
        {
            const string status = "/var/lib/dpkg/status";
            if (!File.Exists(status))
                yield break;
            foreach (var block in File.ReadAllText(status).Split(new[] { "\n\n" }, StringSplitOptions.RemoveEmptyEntries))
            {
                var fields = block.Split('\n').Where(l => !l.StartsWith(" ")).Select(l => l.Split(new[] { ':' }, 2))
                    .Where(p => p.Length == 2).GroupBy(p => p[0]).ToDictionary(g => g.Key, g => g.First()[1].Trim());
                if (!fields.TryGetValue("Status", out var state) || !state.EndsWith("installed") || state.EndsWith("not-installed"))
                    continue;
                string Get(string key) => fields.TryGetValue(key, out var v) ? v : "";
                yield return new ManagementObject("Win32_Product", new List<PropertyData>
                {
                    new PropertyData("Name", Get("Package"), CimType.String),
                    new PropertyData("Version", Get("Version"), CimType.String),
                    new PropertyData("Vendor", Get("Maintainer"), CimType.String),
                    new PropertyData("Description", Get("Description"), CimType.String)
                });
            }
        }
    }
}
