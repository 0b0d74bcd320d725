/*
 * Stores the customer information as UTF-8 JSON in a fixed file under the shared public documents
 * folder. Loading returns null when the folder is missing and creates the folder so that a later
 * save can write there. Saving ignores null, creates the folder if needed, and replaces the file
 * with indented JSON.
 */
using Newtonsoft.Json;
using System;
using System.IO;
using System.Text;

namespace Produktassistent.Settings.Customer
{
    public static class CustomerInformationSerializer
    {
        public static CustomerInformation GetSettingsFromDefaultPath()
        {
            string path = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments), "Evrenia", "Produktassistent");
            string saveFile = Path.Combine(path, "Kundeninformationen.json");

            if (!Directory.Exists(path))
            {
                Directory.CreateDirectory(path);
                return null;
            }

            // If the folder exists but the file does not, the StreamReader constructor throws
            // FileNotFoundException, and this method does not catch it.
            using (StreamReader sr = new StreamReader(saveFile, Encoding.UTF8))
            {
                return JsonConvert.DeserializeObject<CustomerInformation>(sr.ReadToEnd());
            }
        }

        public static void SaveSettingsToDefaultPath(CustomerInformation settings)
        {
            if (settings is null) return;

            string path = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments), "Evrenia", "Produktassistent");
            string saveFile = Path.Combine(path, "Kundeninformationen.json");

            if (!Directory.Exists(path)) Directory.CreateDirectory(path);

            // Passing false for append overwrites any earlier content instead of adding to it.
            using (StreamWriter sw = new StreamWriter(saveFile, false, Encoding.UTF8))
            {
                string jsonText = JsonConvert.SerializeObject(settings, Formatting.Indented);
                sw.Write(jsonText);
            }
        }
    }
}
