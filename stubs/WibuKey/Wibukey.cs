// Stand-in for the WIBU-KEY dongle driver's COM library (WIBUKEYLib), a device driver that
// can't be had here. No dongle is attached to this machine: the driver answers, and every list
// of subsystems and box entries it walks is empty. Only the members the suite calls.
namespace WIBUKEYLib
{
    [System.Runtime.InteropServices.ProgId("Wibukey.Wibukey")]
    public class Wibukey
    {
        /// <summary>Version of the driver as 100 * major + minor.</summary>
        public int ComDriverVersion => 600;
        public int DialogOptions { get; set; }
        public bool WkBoxSimUsed { get; set; }
        public WkSubsystem UsedSubsystem { get; } = new WkSubsystem();
        public WkBoxEntry UsedBoxEntry { get; } = new WkBoxEntry();
        public WkBox UsedWibuBox { get; } = new WkBox();

        /// <summary>Releases the subsystems the last search opened; there are none.</summary>
        public void PurgeAll()
        {
        }
    }

    /// <summary>The subsystems (local, LAN, net) that hold a box; with no box the list is empty.</summary>
    public class WkSubsystem
    {
        public int MoveType { get; set; }
        public bool EOF => true;
        public string ServerName => string.Empty;
        public int Type => 0;
        public void MoveFirst() { }
        public void MoveNext() { }
    }

    /// <summary>The entries (firm code, user code) of the current box; with no box none.</summary>
    public class WkBoxEntry
    {
        public bool EOF => true;
        public int FirmCode => 0;
        public int UserCode => 0;
        public void MoveFirst() { }
        public void MoveNext() { }
    }

    /// <summary>The current box; with no box it has no serial.</summary>
    public class WkBox
    {
        public string SerialText => string.Empty;
        public int SerialHigh => 0;
        public int SerialLow => 0;
    }
}
