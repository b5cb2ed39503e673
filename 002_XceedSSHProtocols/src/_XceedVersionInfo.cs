/*
 * Holds fixed version strings and two-byte version arrays as static members; there is no logic.
 */
using System;

#region Xceed version information
internal class _XceedVersionInfo
{
  public const string BaseVersion = "7.1";
  public const string Version = "7.1.22505.4440";

  /// <summary>
  /// Readonly fixes only the array reference, so code in the assembly can still change its
  /// elements.
  /// </summary>
  public static readonly byte[] UploadLatestVersion = new byte[] { 3, 1 };
  public static readonly byte[] UploadMinVersion = new byte[] { 3, 1 };
  public static readonly byte[] DMSMinVersion = new byte[] { 7, 1 };
}
#endregion
