using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Configuration;
using System.Data.SqlClient;
using GALRINOR.Library.Common.Config;

namespace ZALNOVIO.Library.ADORepository
{
    public static class RepositoryHelper
    {
        /// <summary>
        /// The meta database: connection string "Meta" of the application's configuration file. It may
        /// be set at run time.
        /// </summary>
        public static string MetaConnectionString { get; set; } = ConfigurationManager.ConnectionStrings["Meta"]?.ConnectionString;

        /// <summary>Runs a parameterized statement against the meta database.</summary>
        internal static void Execute(string sql, params object[] nameValuePairs)
        {
            using (var connection = new SqlConnection(MetaConnectionString))
            using (var command = Command(connection, sql, nameValuePairs))
            {
                connection.Open();
                command.ExecuteNonQuery();
            }
        }

        /// <summary>Reads the rows of a parameterized query, each through read.</summary>
        internal static List<T> Query<T>(string sql, Func<SqlDataReader, T> read, params object[] nameValuePairs)
        {
            var rows = new List<T>();
            using (var connection = new SqlConnection(MetaConnectionString))
            using (var command = Command(connection, sql, nameValuePairs))
            {
                connection.Open();
                using (var reader = command.ExecuteReader())
                {
                    while (reader.Read()) rows.Add(read(reader));
                }
            }
            return rows;
        }

        /// <summary>The cached item for id, loaded and kept when there is none (or refresh is set); a null load is not kept.</summary>
        internal static T Cached<T>(ConcurrentDictionary<int, T> cache, int id, bool refresh, Func<int, T> load) where T : class
        {
            T item;
            if (!refresh && cache.TryGetValue(id, out item)) return item;
            item = load(id);
            return item == null ? null : cache[id] = item;
        }

        private static SqlCommand Command(SqlConnection connection, string sql, object[] nameValuePairs)
        {
            var command = new SqlCommand(sql, connection) { CommandTimeout = Utilities.GetCommandTimeoutConfigValue() };
            for (var i = 0; i < nameValuePairs.Length; i += 2)
            {
                command.Parameters.AddWithValue((string)nameValuePairs[i], nameValuePairs[i + 1] ?? DBNull.Value);
            }
            return command;
        }
    }
}
