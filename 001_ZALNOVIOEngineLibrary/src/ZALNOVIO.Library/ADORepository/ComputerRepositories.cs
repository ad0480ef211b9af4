/*
 * Loads computers, domains, credentials and a computer's enabled licence modules from the meta
 * database by id, each class holding its own static dictionary keyed by id. The first three go
 * through RepositoryHelper.Cached, which skips the database on a hit and does not keep an id whose
 * query finds no row, so a later call for that id queries again. The licence-module look-up uses
 * GetOrAdd directly and keeps whatever list it loads, even an empty one. Only the credential
 * look-up can bypass a cached value.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;
using ZALNOVIO.Library.Models;
using ZALNOVIO.Licensing.Library;

namespace ZALNOVIO.Library.ADORepository
{
    /// <summary>The _Cached look-ups keep what they found for the life of the process; unknown ids are not kept.</summary>
    public static class ComputerRepository
    {
        private static readonly ConcurrentDictionary<int, Computer> cache = new ConcurrentDictionary<int, Computer>();

        public static Computer GetComputerById_Cached(int computerId)
        {
            // Only the first matching row is used; FirstOrDefault gives null when no computer has
            // the id, and Convert throws if DomainId, CredentialId or FullyQualifyWMI is DBNull.
            return RepositoryHelper.Cached(cache, computerId, false, id => RepositoryHelper.Query("SELECT Name, DomainId, CredentialId, FullyQualifyWMI FROM Computer WHERE Id = @Id",
                r => new Computer
                {
                    Name = r["Name"].ToString(),
                    DomainId = Convert.ToInt32(r["DomainId"]),
                    CredentialId = Convert.ToInt32(r["CredentialId"]),
                    FullyQualifyWMI = Convert.ToBoolean(r["FullyQualifyWMI"])
                }, "@Id", id).FirstOrDefault());
        }
    }

    public static class DomainsRepository
    {
        private static readonly ConcurrentDictionary<int, Domains> cache = new ConcurrentDictionary<int, Domains>();

        public static Domains GetDomainsById_Cached(int domainId)
        {
            return RepositoryHelper.Cached(cache, domainId, false, id => RepositoryHelper.Query("SELECT IsWorkgroup, FullyQualifiedName FROM Domains WHERE Id = @Id",
                r => new Domains { IsWorkgroup = Convert.ToBoolean(r["IsWorkgroup"]), FullyQualifiedName = r["FullyQualifiedName"].ToString() },
                "@Id", id).FirstOrDefault());
        }
    }

    public static class CredentialsRepository
    {
        private static readonly ConcurrentDictionary<int, Credentials> cache = new ConcurrentDictionary<int, Credentials>();

        /// <summary>forceRefresh reads the credential again instead of taking the cached one.</summary>
        public static Credentials GetCredentialsById_Cached(int credentialId, bool forceRefresh)
        {
            // With forceRefresh the query always runs and a found row replaces the cached one; a
            // refresh that finds no row returns null but leaves the old entry cached.
            return RepositoryHelper.Cached(cache, credentialId, forceRefresh, id => RepositoryHelper.Query("SELECT DomainId FROM Credentials WHERE Id = @Id",
                r => new Credentials { DomainId = Convert.ToInt32(r["DomainId"]) }, "@Id", id).FirstOrDefault());
        }
    }

    public static class ComputerLicenseModuleRepository
    {
        private static readonly ConcurrentDictionary<int, List<LicenseConstants.LicenseModuleFixedName>> cache = new ConcurrentDictionary<int, List<LicenseConstants.LicenseModuleFixedName>>();

        public static List<LicenseConstants.LicenseModuleFixedName> GetEnabledLicenseModuleByComputerId_Cached(int computerId)
        {
            // An empty list is kept too, so modules enabled later are not seen for the life of the
            // process; Enum.Parse throws for a stored name that is not a LicenseModuleFixedName
            // member, and then nothing is kept.
            return cache.GetOrAdd(computerId, id => RepositoryHelper.Query(
                "SELECT LicenseModuleFixedName FROM ComputerLicenseModule WHERE ComputerId = @ComputerId AND Enabled = 1",
                r => (LicenseConstants.LicenseModuleFixedName)Enum.Parse(typeof(LicenseConstants.LicenseModuleFixedName), r["LicenseModuleFixedName"].ToString()),
                "@ComputerId", id));
        }
    }
}
