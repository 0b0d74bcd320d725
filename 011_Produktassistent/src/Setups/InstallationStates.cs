namespace Produktassistent.Setups
{
  /// <summary> State of the setup file in the customer easyT folder.</summary>
  public enum InstallationStates
  {
    /// <summary> No information available.</summary>
    NoInformation,

    /// <summary> No setup files found in the customer easyT folder.</summary>
    NotInstalled,

    /// <summary> An older version is installed.</summary>
    OldVersion,

    /// <summary> The installed version and the current version are the same.</summary>
    CurrentVersion
  }
}
