/*
 * Reads and writes Settings as indented UTF-8 JSON in Einstellungen.json, under
 * Conga\Produktassistent in the common documents folder. When that folder does not exist yet,
 * loading creates it and returns null. Saving creates the folder if needed and overwrites the
 * file.
 */
using Newtonsoft.Json;
using System;
using System.IO;
using System.Text;

namespace Produktassistent.Settings
{
    public class SettingsSerializer
    {
        public static Settings GetSettingsFromDefaultPath()
        {
            var folderPath = System.IO.Path.Combine(Environment.GetFolderPath(
                Environment.SpecialFolder.CommonDocuments), "Conga", "Produktassistent");

            if (!Directory.Exists(folderPath))
            {
                Directory.CreateDirectory(folderPath);
                // A missing folder means nothing has been saved yet, so the caller receives null
                // instead of settings.
                return null;
            }

            using (var reader = new StreamReader(
                Path.Combine(folderPath, "Einstellungen.json"), Encoding.UTF8))
            {
                // Newtonsoft returns null for empty file content as well.
                return JsonConvert.DeserializeObject<Settings>(reader.ReadToEnd());
            }
        }
        public static void SaveSettingsToDefaultPath(Settings settings)
        {
            // A null settings object is ignored and no file is written.
            if (settings == null)
                return;

            var folderPath = System.IO.Path.Combine(Environment.GetFolderPath(
                Environment.SpecialFolder.CommonDocuments), "Conga", "Produktassistent");

            if (!Directory.Exists(folderPath))
                Directory.CreateDirectory(folderPath);

            using (var writer = new StreamWriter(
                    Path.Combine(folderPath, "Einstellungen.json"), false, Encoding.UTF8))
            {
                var json = JsonConvert.SerializeObject(settings, Formatting.Indented);
                writer.Write(json);
            }
        }
    }
}
