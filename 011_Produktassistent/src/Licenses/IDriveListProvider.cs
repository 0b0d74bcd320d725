using System.Collections.Generic;

namespace Produktassistent.Licenses
{
  /// <summary> Creates a list of all logical drives found on a system.</summary>
  public interface IDriveListProvider
  {
    #region methods

    /// <summary> Creates a list of all logical drives found on a system.</summary>
    /// <returns>An <see cref="IList{Drive}"/> instance.</returns>
    IList<Drive> GetDrives();

    #endregion
  }
}
