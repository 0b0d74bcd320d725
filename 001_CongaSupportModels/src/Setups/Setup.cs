/*
 * Full setup record: creator and editor ids, timestamps, display colors and text, a four-part
 * version, validity window and check settings, plus the related category, group, state, symbol and
 * type. For each related record it holds the optional id beside fields of that record such as sort
 * id, color, name, default-selection flag or icon bytes.
 */
using System;
using HumanResourcesEnums;

namespace CongaSupportModels.Setups
{
  public class Setup
  {
    public Guid Id { get; set; }
    public DateTime? ChangedAt { get; set; }
    public DateTime CreatedAt { get; set; }
    public Guid? CreatorId { get; set; }
    public Guid? LastEditorId { get; set; }
    public int BackColor { get; set; }
    public int Color { get; set; }
    public string Name { get; set; }
    public ProgrammIds ProgId { get; set; }
    public string SourceUri { get; set; }
    public int SortId { get; set; }
    public string Text { get; set; }
    public int TextColor { get; set; }
    /// <summary>
    /// An unset UserType reads as Intern, the zero member of UserTypes.
    /// </summary>
    public UserTypes UserType { get; set; }
    public DateTime? ValidFrom { get; set; }
    public DateTime? ValidUntil { get; set; }
    public int VersionMajor { get; set; }
    public int VersionMinor { get; set; }
    public int VersionRelease { get; set; }
    public int VersionBuild { get; set; }

    /// <summary>
    /// An unset CheckMethod reads as Undefined, which shares zero with NoCheck and NichtDefiniert.
    /// </summary>
    public CheckMethods CheckMethod { get; set; }
    public string CheckPath { get; set; }
    public string CheckSubPath { get; set; }
    public string CheckFile { get; set; }
    public string CheckGroup { get; set; }
    public string CheckEntry { get; set; }
    public string CheckValue { get; set; }

    public Guid? CategoryId { get; set; }
    public int CategorySortId { get; set; }

    public Guid? GroupId { get; set; }
    public int GroupSortId { get; set; }

    public Guid? StateId { get; set; }
    public int StateColor { get; set; }
    public bool StateIsSelectedByDefault { get; set; }
    public string StateName { get; set; }
    public int StateSortId { get; set; }

    public Guid? SymbolId { get; set; }
    public byte[] SymbolIcon { get; set; }

    public Guid? TypeId { get; set; }
    public int TypeColor { get; set; }
    public bool TypeIsSelectedByDefault { get; set; }
    public string TypeName { get; set; }
    public int TypeSortId { get; set; }
  }
}
