using System;
using System.Data.SqlClient;
using ZALNOVIO.EngineLibrary;
using ZALNOVIO.EngineLibrary.SearchCache;
using ZALNOVIO.Library.ADORepository;

// Usage:
//   Example.exe "<sql>" [salt]             logic hash, sanitized text and search tokens of a statement
//   Example.exe record "<sql>" ["<parent>"] records a notable query and its parent in the meta database
//   Example.exe rebuild                     rebuilds the search cache, then shows the stored queries and their tokens
//   Example.exe ping <computer id>          pings a computer stored in the meta database
// The meta database is the configuration's connection string "Meta" (Example.exe.config).
class Program
{
    static int Main(string[] args)
    {
        if (args.Length < 1)
        {
            Console.WriteLine("Usage: Example.exe \"<sql>\" [salt] | record \"<sql>\" [\"<parent sql>\"] | rebuild | ping <computer id>");
            return 2;
        }
        switch (args[0])
        {
            case "record":
                var merged = EngineRepositoryExtensions.MergeSQLServerNotableQuery_Cached(DateTime.Now, "", args[1], args.Length > 2 ? args[2] : null, 0);
                Console.WriteLine("Query id: {0}, parent id: {1}", merged.ChildId, merged.HasParent ? merged.ParentId.ToString() : "none");
                return 0;
            case "rebuild":
                Parser.CacheAllEntities("SQLServerNotableQuery");
                ShowStoredQueries();
                return 0;
            case "ping":
                Console.WriteLine("Ping: {0}", ZALNOVIOEngineUtilities.PingComputer(int.Parse(args[1]), 2));
                return 0;
        }
        string sanitized;
        var hash = SQLStatementLogicHashUtility.Calculate(args[0], out sanitized, args.Length > 1 ? args[1] : null);
        Console.WriteLine("Hash:      " + BitConverter.ToString(hash));
        Console.WriteLine("Sanitized: " + sanitized);
        Console.WriteLine("Tokens:    " + string.Join(" ", Parser.Tokenize(Parser.StripFormatting(sanitized))));
        return 0;
    }

    static void ShowStoredQueries()
    {
        using (var connection = new SqlConnection(RepositoryHelper.MetaConnectionString))
        {
            connection.Open();
            var queries = new SqlCommand("SELECT Id, SQLServerNotableQueryParentId, SQLText FROM SQLServerNotableQuery ORDER BY Id", connection).ExecuteReader();
            while (queries.Read())
            {
                Console.WriteLine("#{0} (parent {1}): {2}", queries[0], queries[1] is DBNull ? "none" : queries[1], queries[2]);
                using (var tokens = new SqlConnection(RepositoryHelper.MetaConnectionString))
                {
                    tokens.Open();
                    var command = new SqlCommand("SELECT t.Word, a.Weight FROM SearchCacheAssociation a JOIN SearchCacheToken t ON t.Id = a.SearchCacheTokenId WHERE a.EntityId = @Id ORDER BY t.Word", tokens);
                    command.Parameters.AddWithValue("@Id", queries[0]);
                    var reader = command.ExecuteReader();
                    var words = new System.Collections.Generic.List<string>();
                    while (reader.Read()) words.Add(reader[0] + "×" + reader[1]);
                    Console.WriteLine("    tokens: " + string.Join(" ", words));
                }
            }
        }
    }
}
