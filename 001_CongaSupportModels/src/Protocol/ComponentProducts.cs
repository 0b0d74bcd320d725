/*
 * Component products; Online aliases TeamOnline at zero, so that value may print under either
 * name.
 */
namespace CongaSupportModels.Protocol
{
  public enum ComponentProducts
  {
    TeamOnline = 0,
    Office = 0x0A, // 10
    Online = TeamOnline
  }
}
