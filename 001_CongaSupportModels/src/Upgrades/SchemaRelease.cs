/*
 * Record naming a schema release by id with its MaxSchemaVersion integer.
 */
using System;

namespace CongaSupportModels.Upgrades
{
  public class SchemaRelease
  {
    public Guid Id { get; set; }

    public int MaxSchemaVersion { get; set; }

    public string Name { get; set; }
  }
}
