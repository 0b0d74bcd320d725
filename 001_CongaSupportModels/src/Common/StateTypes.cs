/*
 * Kinds of state; Setup is the sole member and the zero default.
 */
namespace CongaSupportModels.Common
{
  public enum StateTypes
  {
    Setup
  }
}
