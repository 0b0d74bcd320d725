/*
 * Kinds of type entry; Setup is implicitly zero, the default for an unset ObjectType.
 */
namespace CongaSupportModels.Common
{
  public enum TypeTypes
  {
    Setup, // = 0
    NewsEntry = 5,
    ProductDocument = 10
  }
}
