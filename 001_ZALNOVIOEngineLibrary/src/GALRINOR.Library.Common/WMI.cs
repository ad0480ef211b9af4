using System;
using System.Management;

namespace GALRINOR.Library.Common.Win32
{
    public static class WMI
    {
        /// <summary>
        /// Connects to the host's cimv2 namespace, trying up to maxFailures times. True once a
        /// connection succeeds, false after maxFailures failed attempts, null when no attempt is made.
        /// </summary>
        public static bool? WmiPing(string host, int maxFailures)
        {
            for (var attempt = 0; attempt < maxFailures; attempt++)
            {
                try
                {
                    var scope = GetWMIManagementScope(GetWMIConnectionOptions(), "cimv2", null, host);
                    scope.Connect();
                    if (scope.IsConnected) return true;
                }
                catch (Exception)
                {
                    // A failed attempt; the next one starts from a new scope.
                }
            }
            return maxFailures > 0 ? (bool?)false : null;
        }

        public static ConnectionOptions GetWMIConnectionOptions(AuthenticationLevel authentication = AuthenticationLevel.Default)
        {
            return new ConnectionOptions
            {
                Impersonation = ImpersonationLevel.Impersonate,
                Authentication = authentication,
                EnablePrivileges = true
            };
        }

        /// <summary>Scope \\computer[.domain]\root\wmiNamespace.</summary>
        public static ManagementScope GetWMIManagementScope(ConnectionOptions options, string wmiNamespace, string domainFqdn, string computerName)
        {
            var host = string.IsNullOrEmpty(domainFqdn) ? computerName : computerName + "." + domainFqdn;
            return new ManagementScope(@"\\" + host + @"\root\" + wmiNamespace, options);
        }
    }
}
