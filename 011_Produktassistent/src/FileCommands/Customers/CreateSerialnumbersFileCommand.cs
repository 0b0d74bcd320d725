using System.Collections.Generic;
using System.IO;
using System.Linq;
using HumanResourcesEnums;
using Models.CustomerManagement;
using ViewModels.CustomerManagement;
using ViewModels.Services;

namespace FileCommands.Customers
{
  /// <summary>
  /// Writes the serial numbers, one line each with program, number, version and method as the
  /// licence page lists them, to Seriennummern.txt in the temporary folder, and returns its path.
  /// </summary>
  public class CreateSerialnumbersFileCommand : ICreateSerialnumbersFileCommand
  {
    public string CreateFile(IEnumerable<Serialnumber> numbers, IEnumNamesService enumNames)
    {
      var path = Path.Combine(Path.GetTempPath(), "Seriennummern.txt");
      var lines = numbers.Select(number => string.Join("\t",
        enumNames.GetName(number.GetProgramId(), true),
        number.Number,
        number.GetVersionString(),
        enumNames.GetName((SerialNetVersionValues)number.Net)));
      File.WriteAllLines(path, new[] { "Programm\tSeriennummer\tVersion\tMethode" }.Concat(lines));
      return path;
    }
  }
}
