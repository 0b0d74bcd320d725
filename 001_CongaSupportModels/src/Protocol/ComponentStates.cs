/*
 * Component release states stored as 0, 10 and 20, with Preview as the zero default.
 */
namespace CongaSupportModels.Protocol
{
  public enum ComponentStates
  {
    Preview = 0,
    Beta = 0x0A, // 10
    Public = 0x14 // 20
  }
}
