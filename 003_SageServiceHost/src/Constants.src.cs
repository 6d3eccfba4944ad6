namespace Sage.ServiceHost {
  /// <summary>
  /// Constants.
  /// </summary>
  internal sealed class Constants {
    /// <summary>
    /// Windows registry sub-key for the ServiceHost.
    /// </summary>
    public const string ServiceHostSubKey = @"SOFTWARE\Sage\ServiceHost";

    /// <summary>
    /// Private constructor.
    /// </summary>
    private Constants() {}
  }
}
