/*
 * Defines the request and reply shapes for interrogation work, along with string names for
 * commands and their replies. A generic reply carries its payload as an object together with a
 * Type describing it, so a receiver can cast it. The specific reply carries a typed T instead. A
 * T-SQL query names a credential, an instance, a database and the query text. T-SQL results hold
 * column names and values as strings, with a success flag and a message.
 */
using System;
using System.Collections.Generic;
using ZALNOVIO.Library.Models;

namespace ZALNOVIO.EngineLibrary.InterrogationEngine
{
    public class InterrogationGenericInquiry
    {
        // need credential to interrogate 
        // e.g. ListInstances needs list of computers
        // ListDomains &  list of credentials that can have domains.
        public int CredentialId { get; set; }
    }

    public class InterrogationSpecificReply<T>
    {
        public bool Success { get; set; }

        public string Message { get; set; }

        /// <summary>
        /// Set separately from EnclosedObject and describes the type of that object; nothing here
        /// checks that the two agree.
        /// </summary>
        public Type EnclosedType { get; set; }

        public T EnclosedObject { get; set; }
    }

    public class InterrogationGenericReply
    {
        public bool Success { get; set; }

        public string Message { get; set; }

        /// <summary>
        /// Lets a receiver know what to cast EnclosedObject to, since that property is typed only
        /// as object.
        /// </summary>
        public Type EnclosedType {get;set;}
        public object EnclosedObject { get; set; }        
    }

    public class InterrogationTSQLQuery
    {
        public int CredentialId { get; set; }

        public int SQLServerInstanceId { get; set; }

        public string DatabaseName { get; set; }

        public string QueryText { get; set; }
    }

    public class InterrogationTSQLResults
    {
        /// <summary>
        /// Every value is kept as a string, whatever its column type; Fields lists the column
        /// names.
        /// </summary>
        public List<List<string>> Values { get; set; }

        public List<string> Fields { get; set; }

        public bool Success { get; set; }

        public string Message { get; set; }

        /// <summary>
        /// Both lists start empty, so a result with no rows still has non-null Fields and Values.
        /// </summary>
        public InterrogationTSQLResults()
        {
            Fields = new List<string>();
            Values = new List<List<string>>();
        }
    }

    /// <summary>
    /// Each List command has a matching reply name with a Results suffix, for example ListDomains
    /// and ListDomainsResults.
    /// </summary>
    public static class Common
    {
        public static class InterrogationEngineCommands
        {
            public const string ExecuteWithResults = "ExecuteWithResults";
            public const string ExecuteNonQuery = "ExecuteNonQuery";
            public const string ListInstances = "ListInstances";
            public const string ListDomains = "ListDomains";
            public const string ListComputers = "ListComputers";
            public const string ListDatabases = "ListDatabases";
        }

        public static class InterrogationEngineReplies
        {
            public const string QueryResults = "QueryResults";
            public const string ExecuteResults = "ExecuteResults";
            public const string ListInstancesResults = "ListInstancesResults";
            public const string ListDomainsResults = "ListDomainsResults";
            public const string ListComputersResults = "ListComputersResults";
            public const string ListDatabasesResults = "ListDatabasesResults";
        }
    }
}
