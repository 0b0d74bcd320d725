/*
 * Kinds of group; 01 and 02 are plain decimal 1 and 2, and zero names no member.
 */
namespace CongaSupportModels.Common
{
  public enum GroupTypes
  {
    Setup = 01,
    ProtocolComponent = 02,
    State = 10
  }
}
