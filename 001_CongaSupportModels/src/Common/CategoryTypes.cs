/*
 * Kinds of category; numbering starts at 1, so zero, the default for an unset Type, matches no
 * named member.
 */
namespace CongaSupportModels.Common
{
  public enum CategoryTypes
  {
    Setup = 1,
    ProtocolComponent = 2
  }
}
