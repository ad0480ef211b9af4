/*
 * Turns a computer id into what is needed to reach that machine: the cached computer, its domain,
 * its credential and the credential's domain, the enabled license modules, and three WMI
 * management scopes. PingComputer and GetCommonInfo share one rule for the host name. The domain's
 * fully qualified name is used only when FullyQualifyWMI is set and the domain is not a workgroup.
 * Every record comes from a cached repository lookup.
 */
using System.Collections.Generic;
using ZALNOVIO.Library.Models;
using GALRINOR.Library.Common.Win32;
using ZALNOVIO.Library.ADORepository;
using System.Management;

namespace ZALNOVIO.EngineLibrary
{
	/// <summary>
	/// The computer and the credential each carry their own domain, so the two Domains properties
	/// can hold different records.
	/// </summary>
	public class ZALNOVIOEngineConnectionInfo

	{

		public Computer Computer { get; set; }
		
		public Domains ComputerDomain { get; set; }
		
		public Credentials Credential { get; set; }
		
		public Domains CredentialDomain { get; set; }

        /// <summary>
        /// The CIMv2 and WMI scopes are built from these options; the MSCluster scope gets its own
        /// options.
        /// </summary>
        public System.Management.ConnectionOptions WMIConnectionOptions { get; set; }

        public System.Management.ManagementScope WMIScopeCIMv2 { get; set; }

        public System.Management.ManagementScope WMIScopeWMI { get; set; }

        public System.Management.ManagementScope WMIScopeMSCluster { get; set; }
		
		public List<ZALNOVIO.Licensing.Library.LicenseConstants.LicenseModuleFixedName> EnabledLicenseModule { get; set; }
	
	}

	public static class ZALNOVIOEngineUtilities
    {
		public const int EngineUserId = -1;

        /// <summary>
        /// Returns false when the id matches no computer; otherwise it returns WMI.WmiPing's
        /// nullable result, passing maxFailures through. Example: computer "db01" with
        /// FullyQualifyWMI set, in a domain named "corp.local", is pinged as "db01.corp.local"; in
        /// a workgroup it is pinged as "db01".
        /// </summary>
        public static bool? PingComputer(int computerId, int maxFailures)
        {
            var computer = ComputerRepository.GetComputerById_Cached(computerId);

            if (computer != null)
            {
                var computerFQDN = computer.Name;

                var computerDomain = DomainsRepository.GetDomainsById_Cached(computer.DomainId);
                // The workgroup check comes first, so FullyQualifyWMI has no effect for a
                // workgroup machine.
                if (!computerDomain.IsWorkgroup)
                {
                    if (computer.FullyQualifyWMI)
                    {
                        computerFQDN = computer.Name + "." + computerDomain.FullyQualifiedName;
                    }
                }

                return WMI.WmiPing(computerFQDN, maxFailures);
            }
            else
            {
                return false;
            }
        }

		/// <summary>
		/// The lookups must run in this order: the computer supplies DomainId and CredentialId, and
		/// the credential then supplies its own DomainId.
		/// </summary>
		public static ZALNOVIOEngineConnectionInfo GetCommonInfo(int computerId)
		{
			var computer = ComputerRepository.GetComputerById_Cached(computerId);

            var computerDomain = DomainsRepository.GetDomainsById_Cached(computer.DomainId);

            var credential = CredentialsRepository.GetCredentialsById_Cached(computer.CredentialId, false);

            var credentialDomain = DomainsRepository.GetDomainsById_Cached(credential.DomainId);
			
			var enabledLicenseModule = ComputerLicenseModuleRepository.GetEnabledLicenseModuleByComputerId_Cached(computerId);

            System.Management.ConnectionOptions wmiConnectionOptions = null;
            System.Management.ManagementScope wmiScopeCIMv2 = null;
            System.Management.ManagementScope wmiScopeWMI = null;
            System.Management.ManagementScope wmiScopeMSCluster = null;

            wmiConnectionOptions = WMI.GetWMIConnectionOptions();
            // As in PingComputer, the domain name is passed only when FullyQualifyWMI is set and
            // the domain is not a workgroup.
            wmiScopeCIMv2 = WMI.GetWMIManagementScope(wmiConnectionOptions, "cimv2", (computer.FullyQualifyWMI && !computerDomain.IsWorkgroup ? computerDomain.FullyQualifiedName : null), computer.Name);
            wmiScopeWMI = WMI.GetWMIManagementScope(wmiConnectionOptions, "wmi", (computer.FullyQualifyWMI && !computerDomain.IsWorkgroup ? computerDomain.FullyQualifiedName : null), computer.Name);
            // The MSCluster scope uses fresh options at PacketPrivacy authentication rather than
            // the shared options passed to the cimv2 and wmi scopes.
            wmiScopeMSCluster = WMI.GetWMIManagementScope(WMI.GetWMIConnectionOptions(System.Management.AuthenticationLevel.PacketPrivacy), "MSCluster", (computer.FullyQualifyWMI && !computerDomain.IsWorkgroup ? computerDomain.FullyQualifiedName : null), computer.Name);

            return new ZALNOVIOEngineConnectionInfo()
			{
				Computer = computer,
				EnabledLicenseModule = enabledLicenseModule,
				ComputerDomain = computerDomain,
				Credential = credential,
				CredentialDomain = credentialDomain,
                WMIConnectionOptions = wmiConnectionOptions,
                WMIScopeCIMv2 = wmiScopeCIMv2,
                WMIScopeWMI = wmiScopeWMI,
                WMIScopeMSCluster = wmiScopeMSCluster
			};
		}
	}
}
