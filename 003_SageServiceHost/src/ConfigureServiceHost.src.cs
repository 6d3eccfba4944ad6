using System;
using System.Diagnostics;
using System.Globalization;
using System.Net;
using Sage.Diagnostics;

namespace Sage.ServiceHost {
  /// <summary>
  /// Determines the .NET InstallUtil ServiceHost configuration parameters for things like Server Name and server, workstation from settings information in the Windows registry.
  /// </summary>
  public sealed class ConfigureServiceHost : IConfigureServiceHost {
    /// <summary>
    /// Set only after a determination finishes, so all three properties run it at most once per
    /// instance. If an exception escapes before that point, the next property read tries again.
    /// </summary>
    private bool _initialized;
    private OperationModes _operationModes;
    private WorkstationConnectedState _workstationConnectedState;
    private string _serverName;

    /// <summary>
    /// Public constructor.
    /// </summary>
    public ConfigureServiceHost() {}

    /// <see cref="IConfigureServiceHost.WorkstationConnectedState"/>
    WorkstationConnectedState IConfigureServiceHost.WorkstationConnectedState {
      get {
        if (!_initialized) {
          DetermineOperationModesAndConnectedState();
        }
        return _workstationConnectedState;
      }
    }

    /// <see cref="IConfigureServiceHost.OperationModes"/>
    OperationModes IConfigureServiceHost.OperationModes {
      get {
        if (!_initialized) {
          DetermineOperationModesAndConnectedState();
        }
        return _operationModes;
      }
    }

    /// <see cref="IConfigureServiceHost.ServerName"/>
    string IConfigureServiceHost.ServerName {
      get {
        if (!_initialized) {
          DetermineOperationModesAndConnectedState();
        }
        return _serverName;
      }
    }

    /// <summary>
    /// Determines whether a server name is safe to pass to ping as a host argument.
    /// </summary>
    /// <param name="serverName">Server name or IP address.</param>
    /// <returns><see langword="true"/> if it only holds host name or IP address characters.</returns>
    private static bool IsValidPingTarget(string serverName) {
      // An empty string passes this check. The caller only reaches it with a non-empty name.
      foreach (char c in serverName) {
        // ':' and '%' let IPv6 addresses with a zone suffix through. Any other character, such as
        // a space or quote, rejects the name.
        if (!char.IsLetterOrDigit(c) && c != '.' && c != '-' && c != '_' && c != ':' && c != '%') {
          return false;
        }
      }
      return true;
    }

    /// <summary>
    /// Determines the operation mode for configuring the ServiceHost.
    /// </summary>
    private void DetermineOperationModesAndConnectedState() {
      InfoTrace.WriteLine(this, "Environment.MachineName={0}", Environment.MachineName);
      InfoTrace.WriteLine(this, "Dns.GetHostName()={0}", Dns.GetHostName());
      IPHostEntry localIPHostEntry = Dns.GetHostByName(Dns.GetHostName());
      IPAddress[] ipAddresses = localIPHostEntry.AddressList;
      for (int i = 0; i < ipAddresses.Length; i++) {
        InfoTrace.WriteLine(this, "IP address {0}:  {1}", i, ipAddresses[i].ToString());
      }

      string serverName = string.Empty;
      Microsoft.Win32.RegistryKey registryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(Constants.ServiceHostSubKey);
      if (null != registryKey) {
        // If the sub-key is missing, the name stays empty and the else branch makes this machine
        // the server. If the key exists but has no Server value, the host name is used, which
        // leads to the same result.
        serverName = (string)registryKey.GetValue("Server", Dns.GetHostName());
        registryKey.Close();
      }

      // This logic must be kept in sync with InstallServiceHost.PopulateRegistrySubKey().
      if (0 < serverName.Length) {
        bool serverNameIsMyIPAddress = false;
        if (-1 != serverName.IndexOf('.')) {
          for (int i = 0; !serverNameIsMyIPAddress && i < ipAddresses.Length; i++) {
            if (0 == String.Compare(serverName, ipAddresses[i].ToString(), true, CultureInfo.InvariantCulture)) {
              serverNameIsMyIPAddress = true;
            }
          }
        }
        // The host name comparison ignores case.
        if (serverNameIsMyIPAddress || 0 == String.Compare(serverName, Dns.GetHostName(), true, CultureInfo.InvariantCulture)) {
          _operationModes = OperationModes.Server;
          _workstationConnectedState = WorkstationConnectedState.Connected;
          _serverName = serverName;
        } else {
          _operationModes = OperationModes.Workstation;
          try {
            // A rejected name is never put on the ping command line; it is reported as Disconnected
            // instead.
            if (!IsValidPingTarget(serverName)) {
              _workstationConnectedState = WorkstationConnectedState.Disconnected;
            } else {
              // ping & wait for no more than 5-sec with 1 packet
              const int count = 1;
              const int timeoutMilliseconds = 5000;
              // This builds, for example, "-n 1 -w 5000 SRV01", on Unix "-c 1 -W 5 SRV01" (the
              // timeout in seconds). Exit code 0 means a reply came back.
              bool unix = Environment.OSVersion.Platform == PlatformID.Unix;
              ProcessStartInfo pingStartInfo = new ProcessStartInfo("ping", string.Format(System.Globalization.CultureInfo.InvariantCulture, unix ? "-c {0} -W {1} {2}" : "-n {0} -w {1} {2}", count, unix ? timeoutMilliseconds / 1000 : timeoutMilliseconds, serverName));
              pingStartInfo.WindowStyle = ProcessWindowStyle.Hidden;
              pingStartInfo.RedirectStandardOutput = true;
              pingStartInfo.UseShellExecute = false;
              pingStartInfo.CreateNoWindow = true;
              Process pingProcess = Process.Start(pingStartInfo);

              // ExitCode is only valid after the process has exited.
              pingProcess.WaitForExit();
              InfoTrace.WriteLine(this, "ping serverName={0} pingProcess.ExitCode={1}", serverName, pingProcess.ExitCode);
              VerboseTrace.WriteLine(this, pingProcess.StandardOutput.ReadToEnd());
              if (0 == pingProcess.ExitCode) {
                _workstationConnectedState = WorkstationConnectedState.Connected;
              } else {
                _workstationConnectedState = WorkstationConnectedState.Disconnected;
              }
            }
          } catch (System.Exception ex) {
            // Any failure leaves the connected state at its previous value, which is the default
            // on first run. The mode stays Workstation and the name is still recorded.
            ErrorTrace.WriteLine(this, ex.ToString());
          }
          // The name is kept whether the ping result is Connected or Disconnected.
          _serverName = serverName;
        }
      } else {
        _operationModes = OperationModes.Server;
        _workstationConnectedState = WorkstationConnectedState.Connected;
        _serverName = Dns.GetHostName();
      }
      _initialized = true;
      InfoTrace.WriteLine(this, "_operationModes:  {0}", _operationModes);
      InfoTrace.WriteLine(this, "_workstationConnectedState:  {0}", _workstationConnectedState);
      InfoTrace.WriteLine(this, "_serverName:  {0}", _serverName);
    }
  }
}
