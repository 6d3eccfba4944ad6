using System;
using System.Collections;
using System.Globalization;
using System.IO;
using System.Net;
using Sage.Configuration;
using static Sage.Configuration.Paths;

namespace Sage.ServiceHost {
  /// <summary>
  /// .NET InstallUtil ServiceHost configuration parameters for things like Server Name and server, workstation.
  /// </summary>
  public sealed class InstallServiceHost : IInstallServiceHost {
    /// <summary>
    /// Public constructor.
    /// </summary>
    public InstallServiceHost() {}

    /// <see cref="IInstallServiceHost.AfterUninstall"/>
    void IInstallServiceHost.AfterUninstall(TextWriter installContextLogWriter, IDictionary installContextParameters, IDictionary savedState) {
      // This removes the whole sub-key, so a later ConfigureServiceHost treats the machine as the
      // server.
      DeleteRegistrySubKey();
    }

    /// <summary>
    /// Read the <c>Software\Solvinor\General</c> <c>System Directory</c> from the Windows registry.
    /// </summary>
    /// <param name="installContextLogWriter">Install context log writer.</param>
    /// <returns>System directory.</returns>
    private static string ReadSystemFolder(TextWriter installContextLogWriter) {
      string result = String.Empty;
      // A missing key yields an empty folder.
      Microsoft.Win32.RegistryKey generalSolvinorRegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(@"Software\Solvinor\General");
      if (null != generalSolvinorRegistryKey) {
        installContextLogWriter.WriteLine(@"opened key for Software\Solvinor\General");
        result = PathUtils.Normalize(generalSolvinorRegistryKey.GetValue(@"System Directory", string.Empty) as string);
        installContextLogWriter.WriteLine(string.Format(CultureInfo.InvariantCulture, "retval={0}", result));
      }
      // The trailing slash is stripped so that logged paths compare consistently before and after
      // Refresh.
      return PathUtils.StripTrailingSlash(result);
    }

    /// <summary>
    /// Determines whether the specified directory path is accessible by the current user.
    /// </summary>
    /// <param name="installContextLogWriter">Install context log writer.</param>
    /// <param name="path">The directory being tested.</param>
    /// <returns><see langword="true"/> if the directory is accessible; <see langword="false"/> if the directory is either not accessible, or invalid.</returns>
    public static bool IsAccessibleDirectory(TextWriter installContextLogWriter, string path) {
      // Any exception from the check is logged and gives false.
      bool result = false;
      try {
        result = Directory.Exists(path);
      } catch (Exception e) {
        installContextLogWriter.WriteLine(e.Message);
      }
      return result;
    }

    /// <summary>
    /// Invoked after the transaction is finalized (committed) when the install package is being installed.
    /// </summary>
    /// <param name="installContextLogWriter">Install context log writer.</param>
    /// <param name="installContextParameters">A dictionary containing the values in CustomActionData.</param>
    /// <param name="stateSaver">An empty dictionary to be populated with state to persist.</param>
    void IInstallServiceHost.AfterCommit(TextWriter installContextLogWriter, IDictionary installContextParameters, IDictionary stateSaver) {
      installContextLogWriter.WriteLine(string.Format(CultureInfo.InvariantCulture, "Environment.MachineName={0}", Environment.MachineName));
      installContextLogWriter.WriteLine(string.Format(CultureInfo.InvariantCulture, "Dns.GetHostName()={0}", Dns.GetHostName()));
      IPHostEntry localIPHostEntry = Dns.GetHostByName(Dns.GetHostName());
      IPAddress[] ipAddresses = localIPHostEntry.AddressList;
      for (int i = 0; i < ipAddresses.Length; i++) {
        installContextLogWriter.WriteLine(string.Format(CultureInfo.InvariantCulture, "IP address {0}:  {1}", i, ipAddresses[i].ToString()));
      }
      // The values before Refresh are logged so they can be compared with the values after it.
      // ReadSystemFolder runs once for each argument that uses it, and each run writes its own log
      // lines.
      installContextLogWriter.WriteLine(string.Format(CultureInfo.InvariantCulture, "SystemMode={0} (before Refresh)", AccountingPaths.SystemMode));
      installContextLogWriter.WriteLine(string.Format(CultureInfo.InvariantCulture, "ReadSystemFolder (before Refresh)={0}", ReadSystemFolder(installContextLogWriter)));
      installContextLogWriter.WriteLine(string.Format(CultureInfo.InvariantCulture, "IsAccessibleDirectory('{0}')={1} (before Refresh)", ReadSystemFolder(installContextLogWriter), IsAccessibleDirectory(installContextLogWriter, ReadSystemFolder(installContextLogWriter))));

      // Invalidate the folder information from the data access library.
      installContextLogWriter.WriteLine("Invoking Paths.AccountingPaths.Refresh()");
      // This must come before the switch so that SystemMode and EnterpriseSystemFolder reflect the
      // settings just installed.
      AccountingPaths.Refresh();

      installContextLogWriter.WriteLine(string.Format(CultureInfo.InvariantCulture, "SystemMode={0} (after Refresh)", AccountingPaths.SystemMode));
      installContextLogWriter.WriteLine(string.Format(CultureInfo.InvariantCulture, "ReadSystemFolder (after Refresh)={0}", ReadSystemFolder(installContextLogWriter)));
      installContextLogWriter.WriteLine(string.Format(CultureInfo.InvariantCulture, "IsAccessibleDirectory('{0}')={1} (after Refresh)", ReadSystemFolder(installContextLogWriter), IsAccessibleDirectory(installContextLogWriter, ReadSystemFolder(installContextLogWriter))));

      // A mode not listed here leaves the registry unchanged.
      switch (AccountingPaths.SystemMode) {
        case SystemModeEnum.Client:
          // On failure the key is deleted, so ConfigureServiceHost falls back to Server mode.
          if (!PopulateRegistrySubKey(installContextLogWriter, Accounting.EnterpriseSystemFolder, ipAddresses)) {
            DeleteRegistrySubKey();
          }
          break;
        case SystemModeEnum.Enterprise:
          if (!PopulateRegistrySubKey(installContextLogWriter, Accounting.EnterpriseSystemFolder, ipAddresses)) {
            DeleteRegistrySubKey();
          }
          break;
        case SystemModeEnum.Personal:
          if (!PopulateRegistrySubKey(installContextLogWriter, Accounting.EnterpriseSystemFolder, ipAddresses)) {
            DeleteRegistrySubKey();
          }
          break;
        case SystemModeEnum.Standalone:
          // Standalone never records a server name.
          DeleteRegistrySubKey();
          break;
      }
    }

    /// <summary>
    /// Attempt to set or delete <c>HKEY_LOCAL_MACHINE</c> <c>SOFTWARE\Sage\ServiceHost</c> <c>Server</c>
    /// from <c>SystemMode</c> and the enterprise system folder.  <c>SOFTWARE\Sage\ServiceHost</c> <c>Server</c>
    /// is read by workstations.
    /// </summary>
    /// <param name="installContextLogWriter">Install context log writer.</param>
    /// <param name="serverSystemFolder">Non-<see langword="null"/> server System Directory.</param>
    /// <param name="ipAddresses">Directory service entry addresses.</param>
    /// <returns><see langword="true"/> if set or deleted; <see langword="false"/> if <i>SystemMode</i> indicates SQL Client mode but there appears to be something wrong with <i>serverSystemFolder</i>.</returns>
    private static bool PopulateRegistrySubKey(TextWriter installContextLogWriter, string serverSystemFolder, IPAddress[] ipAddresses) {
      bool result = true;
      // Returning false makes the caller delete the sub-key.
      if (null == serverSystemFolder || 0 == serverSystemFolder.Length) {
        installContextLogWriter.WriteLine(string.Format(CultureInfo.InvariantCulture, "serverSystemFolder is null or empty"));
        result = false;
      } else {
        string serverName = string.Empty;
        // For example, "\\SRV01\Share\Data" splits into "", "", "SRV01", "Share", "Data". Token 2
        // is the server.
        if (0 == serverSystemFolder.IndexOf(@"\\")) {
          // UNC path
          installContextLogWriter.WriteLine(string.Format(CultureInfo.InvariantCulture, "'{0}' is a UNC path", serverSystemFolder));
          string[] serverSystemFolderTokens = serverSystemFolder.Split('\\');
          if (null == serverSystemFolderTokens || serverSystemFolderTokens.Length < 3) {
            installContextLogWriter.WriteLine(string.Format(CultureInfo.InvariantCulture, "Invalid serverSystemFolder={0};  expected UNC path", serverSystemFolder));
            result = false;
          } else {
            // A bare "\\" gives an empty token here, so nothing is written or deleted.
            serverName = serverSystemFolderTokens[2];
            installContextLogWriter.WriteLine(string.Format(CultureInfo.InvariantCulture, "serverName={0}", serverName));
          }
        } else {
          // Otherwise, assume a mapped drive path.
          installContextLogWriter.WriteLine(string.Format(CultureInfo.InvariantCulture, "'{0}' is not a UNC path;  assuming a drive-letter path", serverSystemFolder));
          // Expects a drive letter first, for example "F:\Data" has ':' at index 1.
          if (serverSystemFolder.IndexOf(":") != 1) {
            // It is probably both a relative path and a PersonalMode setup so that there is no mapped drive.
            installContextLogWriter.WriteLine(string.Format(CultureInfo.InvariantCulture, "Invalid serverSystemFolder={0};  expected mapped drive path", serverSystemFolder));
            result = false;
          } else {
            serverName = PathUtils.ServerNameFromMappedFolder(serverSystemFolder);
            installContextLogWriter.WriteLine(string.Format(CultureInfo.InvariantCulture, "ServerNameFromMappedFolder('{0}')={1}", serverSystemFolder, serverName));
            // Environment.MachineName is the NetBIOS name and may differ from the DNS host name.
            // Using the host name lets the comparison below recognise this machine. This
            // comparison is case-sensitive.
            if (serverName == Environment.MachineName && serverName != Dns.GetHostName()) {
              installContextLogWriter.WriteLine(string.Format(CultureInfo.InvariantCulture, "Resetting serverName (currently '{0}') to '{1}'", serverName, Dns.GetHostName()));
              serverName = Dns.GetHostName();
            }
          }
        }
        // An empty name writes and deletes nothing, and the method still returns true.
        if (0 < serverName.Length) {
          bool serverNameIsMyIPAddress = false;
          // This logic must match ConfigureServiceHost.DetermineOperationModesAndConnectedState:
          // dotted names are checked against local addresses, and other names against the host
          // name, ignoring case.
          if (-1 != serverName.IndexOf('.')) {
            // serverName looks like an IP address
            installContextLogWriter.WriteLine(string.Format(CultureInfo.InvariantCulture, "'{0}' contains a '.';  assuming an IP address", serverName));
            for (int i = 0; !serverNameIsMyIPAddress && i < ipAddresses.Length; i++) {
              if (0 == String.Compare(serverName, ipAddresses[i].ToString(), true, CultureInfo.InvariantCulture)) {
                installContextLogWriter.WriteLine(string.Format(CultureInfo.InvariantCulture, "'{0}' is an IP address of this machine", serverName));
                serverNameIsMyIPAddress = true;
              }
            }
          }
          if (serverNameIsMyIPAddress || 0 == String.Compare(serverName, Dns.GetHostName(), true, CultureInfo.InvariantCulture)) {
            installContextLogWriter.WriteLine("serverNameIsMyIPAddress || serverName==Dns.GetHostName();  this machine is the server;  no registry key is needed");
            // The key is opened only to test that it exists, because DeleteSubKeyTree throws on a
            // missing key. The handle is closed before the tree is deleted.
            Microsoft.Win32.RegistryKey armSubKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Sage\ServiceHost", true);
            if (null != armSubKey) {
              installContextLogWriter.WriteLine("Deleting registry key");
              armSubKey.Close();
              Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree(@"SOFTWARE\Sage\ServiceHost");
            }
          } else {
            // This is a workstation or data server that needs to talk to a different server.
            installContextLogWriter.WriteLine(string.Format(CultureInfo.InvariantCulture, "!(serverNameIsMyIPAddress || serverName==Dns.GetHostName());  this machine is not the server;  setting registry key to '{0}'", serverName));
            // CreateSubKey opens the key if it already exists, so the value is overwritten.
            Microsoft.Win32.RegistryKey armSubKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(@"SOFTWARE\Sage\ServiceHost");
            armSubKey.SetValue("Server", serverName);
            armSubKey.Close();
            installContextLogWriter.WriteLine(string.Format(CultureInfo.InvariantCulture, "Finished setting registry key to '{0}'", serverName));
          }
        }
      }
      return result;
    }

    /// <summary>
    /// Delete the entire <c>SOFTWARE\Sage\ServiceHost</c> subkey.
    /// </summary>
    private static void DeleteRegistrySubKey() {
      // The key is opened first because DeleteSubKeyTree throws when the sub-key is absent.
      // Deleting a key that is not there therefore does nothing.
      Microsoft.Win32.RegistryKey armSubKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(Constants.ServiceHostSubKey, true);
      if (null != armSubKey) {
        armSubKey.Close();
        Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree(Constants.ServiceHostSubKey);
      }
    }
  }
}
