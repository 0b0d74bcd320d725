using CongaSupportModels.Setups;
using System;
using System.Drawing;

namespace Produktassistent.Setups
{
    /// <summary>
    /// Datenhaltung/Anzeige für Setups in der Listenansicht 
    /// </summary>
    public class SetupData
    {
        /// <summary>
        /// Die ID des Setups im Service-Broker
        /// </summary>
        public Guid Id { get; set; }

        /// <summary>
        /// Die Farbe, in der das Setup dargestellt werden soll
        /// </summary>
        public int BackColor { get; set; }

        /// <summary>
        /// Die Farbe, in der das Setup dargestellt werden soll
        /// </summary>
        public int Color { get; set; }

        /// <summary>
        /// DownloadFortschritt
        /// </summary>
        public int DownloadPercent { get; set; }

        /// <summary>
        /// Die Downloadurl des Setups
        /// </summary>
        public string DownloadUrl { get; set; }

        /// <summary>
        /// Das Icon des Setups
        /// </summary>
        public byte[] Icon { get; set; }

        /// <summary>
        /// Download läuft (noch) nicht
        /// </summary>
        public bool IsDownloading { get; set; }

        /// <summary>
        /// Der Pfad der lokalen Kopie des Setups
        /// </summary>
        public string LocalUrl { get; set; }

        /// <summary>
        /// Der Name des Setups
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// Der InstallationStatus des Setups
        /// </summary>
        public InstallationStates InstallationState { get; set; }

        /// <summary>
        /// Der Status des Setups
        /// </summary>
        public InstallationStates SetupState { get; set; }

        /// <summary>
        /// Die verfügbare Version des Setups
        /// </summary>
        public string AvailableVersion { get; set; }

        /// <summary>
        /// Die im System installierte Version
        /// </summary>
        public string InstalledVersion { get; set; }

        /// <summary>
        /// Die in der heruntergeladenen Version
        /// </summary>
        public string SetupVersion { get; set; }

        /// <summary>
        /// Die Methode, wie die Version geprüft wurde
        /// </summary>
        public CheckMethods CheckMethod { get; set; }

        /// <summary>
        /// Der Dateipfad, in dem die Version geprüft wurde
        /// </summary>
        public string CheckPath { get; set; }

        /// <summary>
        /// Der Dateiname, in dem die Version geprüft wurde
        /// </summary>
        public string CheckFile { get; set; }

        /// <summary>
        /// Der Text/Die Beschreibung des Setups
        /// </summary>
        public string Text { get; set; }

        /// <summary>
        /// Vorder/Schriftfarbe
        /// </summary>
        public int TextColor { get; set; }

        /// <summary>
        /// Die ID des Setup-Status
        /// </summary>
        public Guid? StateId { get; set; }

        /// <summary>
        /// Farbe des Setup-Status
        /// </summary>
        public int StateColor { get; set; }

        /// <summary>
        /// Ist der Setup-Status standardmäßig auszuwählen
        /// </summary>
        public bool StateIsSelectedByDefault { get; set; }

        /// <summary>
        /// Sortierung des Setup-Status
        /// </summary>
        public int StateSortId { get; set; }

        /// <summary>
        /// Der Name/Beschreibung des Setup-Status
        /// </summary>
        public string StateName { get; set; }

        /// <summary>
        /// Die ID des Setup-Typs
        /// </summary>
        public Guid? TypeId { get; set; }

        /// <summary>
        /// Farbe des Setup-Typs
        /// </summary>
        public int TypeColor { get; set; }

        /// <summary>
        /// Soll des Setup-Typ standardmäßig angezeigt werden
        /// </summary>
        public bool TypeIsSelectedByDefault { get; set; }

        /// <summary>
        /// Der Name/Die Beschreibung des Setup-Typs
        /// </summary>
        public string TypeName { get; set; }

        /// <summary>
        /// Die Sortieung des Setup-Typs
        /// </summary>
        public int TypeSortId { get; set; }

        /// <summary>
        /// Prüft ob die letzte Downloadversion noch aktuell ist
        /// </summary>
        public bool IsLocalSetupVersionCurrent()
        {
            if (string.IsNullOrWhiteSpace(SetupVersion) || string.IsNullOrWhiteSpace(AvailableVersion))
            {
                return false;// Keine Versionsdaten
            }

            // Parts are compared as numbers, not text, so "1.10" counts as newer than "1.9".
            var localVersionPortions = SetupVersion.Split('.');
            var availableVersionPortions = AvailableVersion.Split('.');

            // Only the parts both versions have are compared. With "1.2" local and "1.2.5"
            // available, no part differs and the result is true.
            for (int i = 0; i < localVersionPortions.Length && i < availableVersionPortions.Length; i++)
            {
                // A local part that is not a number, such as "1.2a", makes the result false.
                if (!int.TryParse(localVersionPortions[i], out int localPortion))
                {
                    return false;// Lokale Version nicht lesbar
                }

                int availablePortion = int.Parse(availableVersionPortions[i]);
                // The first differing part decides and later parts are ignored. For "2.0.9" local
                // against "2.1.0" available, the result is false at the second part.
                if (localPortion < availablePortion)
                {
                    return false;// Lokales Setup ist zu alt
                }

                // For "2.1.0" local against "2.0.9" available, the result is true at the second
                // part.
                if (localPortion > availablePortion)
                {
                    return true;// Lokales Setup ist neuer
                }
            }

            // Reached when all shared parts are equal, e.g. "3.4" and "3.4", or when one version
            // has more parts than the other.
            return true;// Lokales Setup ist aktuell (vermutlich zu neu)

        }

    }
}
