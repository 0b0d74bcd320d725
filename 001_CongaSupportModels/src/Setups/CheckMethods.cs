/*
 * Check methods with alias names sharing the Undefined and File values, so converting those values
 * to text may yield any of their names.
 */
namespace CongaSupportModels.Setups
{
  public enum CheckMethods
  {
    Undefined = 00,
    File = 01,
    Ini = 10,
    Registry = 20,
    NoCheck = Undefined,
    NichtDefiniert = Undefined,
    FileInformation = File,
    Datei = File
  }
}
