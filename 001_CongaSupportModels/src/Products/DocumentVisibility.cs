/*
 * Visibility levels stored as 0, 11 and 99; All is the zero default.
 */
namespace CongaSupportModels.Products
{
  public enum DocumentVisibility
  {
    All = 0,
    OnlyLicensed = 0x0B,
    Experimental = 0x63 // 99
  }
}
