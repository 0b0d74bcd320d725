using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using ViewModels.IO.Commands;

namespace FileCommands
{
  /// <summary>
  /// Reads the connection data of an environment file: lines NAME=VALUE with the names Server,
  /// Database, User, Password and UseIntegratedSecurity (true/false); lines starting with # are
  /// comments. Server and Database must be given, User and Password too unless
  /// UseIntegratedSecurity is true.
  /// </summary>
  public class GetConnectionInfoCommand : IGetConnectionInfoFromEnvironmentCommand
  {
    /// <summary>Lets the user pick the file; null when the dialog is cancelled.</summary>
    public Tuple<string, ConnectionInfo> GetConnectionInfo()
    {
      using (var dialog = new OpenFileDialog { Filter = "Umgebungsdateien (*.env)|*.env|Alle Dateien (*.*)|*.*" })
      {
        if (dialog.ShowDialog() != DialogResult.OK)
        {
          return null;
        }

        return Tuple.Create(dialog.FileName, GetConnectionInfo(dialog.FileName));
      }
    }

    public ConnectionInfo GetConnectionInfo(string fileName)
    {
      var values = File.ReadAllLines(fileName)
        .Select(line => line.Trim())
        .Where(line => line.Length > 0 && !line.StartsWith("#"))
        .Select(line => line.Split(new[] { '=' }, 2))
        .Where(pair => pair.Length == 2)
        .ToDictionary(pair => pair[0].Trim(), pair => pair[1].Trim(), StringComparer.OrdinalIgnoreCase);

      string Get(string name)
      {
        if (!values.TryGetValue(name, out var value))
        {
          throw new InvalidDataException($"In der Umgebungsdatei {fileName} fehlt der Eintrag {name}.");
        }

        return value;
      }

      var info = new ConnectionInfo
      {
        Server = Get(nameof(ConnectionInfo.Server)),
        Database = Get(nameof(ConnectionInfo.Database)),
        UseIntegratedSecurity = values.TryGetValue(nameof(ConnectionInfo.UseIntegratedSecurity), out var integrated)
          && bool.Parse(integrated)
      };
      if (!info.UseIntegratedSecurity)
      {
        info.User = Get(nameof(ConnectionInfo.User));
        info.Password = Get(nameof(ConnectionInfo.Password));
      }

      return info;
    }
  }
}
