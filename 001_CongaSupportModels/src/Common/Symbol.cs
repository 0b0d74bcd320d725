/*
 * Data record pairing a symbol id with its icon bytes.
 */
using System;

namespace CongaSupportModels.Common
{
  public class Symbol
  {
    public Guid Id { get; set; }
    public byte[] Icon { get; set; }
  }
}
