/*
 * Flat setup record holding ids of the creator, editor, state, symbol and type, timestamps,
 * display colors and text, a four-part version, a validity window and a group of check settings.
 * Unlike Setups.Setup it carries only the related ids, with no names, sort ids or icons of those
 * records.
 */
using System;
using HumanResourcesEnums;

namespace CongaSupportModels.Dtf.Setups
{
  public class Setup
  {
    public Guid Id { get; set; }
    public DateTime? ChangedAt { get; set; }
    public DateTime CreatedAt { get; set; }
    public Guid? CreatorId { get; set; }
    public Guid? LastEditorId { get; set; }
    public Guid? StateId { get; set; }
    public Guid? SymbolId { get; set; }
    public Guid? TypeId { get; set; }

    public int BackColor { get; set; }
    public int Color { get; set; }
    public string Name { get; set; }
    public ProgrammIds ProgId { get; set; }
    public string SourceUri { get; set; }
    public int SortId { get; set; }
    public string Text { get; set; }
    public int TextColor { get; set; }
    /// <summary>
    /// Fully qualified because inside this namespace a bare Setups would resolve to
    /// CongaSupportModels.Dtf.Setups, which lacks these enums.
    /// </summary>
    public CongaSupportModels.Setups.UserTypes UserType { get; set; }
    public DateTime? ValidFrom { get; set; }
    public DateTime? ValidUntil { get; set; }
    public int VersionMajor { get; set; }
    public int VersionMinor { get; set; }
    public int VersionRelease { get; set; }
    public int VersionBuild { get; set; }

    public CongaSupportModels.Setups.CheckMethods CheckMethod { get; set; }
    public string CheckPath { get; set; }
    public string CheckSubPath { get; set; }
    public string CheckFile { get; set; }
    public string CheckGroup { get; set; }
    public string CheckEntry { get; set; }
    public string CheckValue { get; set; }
  }
}
