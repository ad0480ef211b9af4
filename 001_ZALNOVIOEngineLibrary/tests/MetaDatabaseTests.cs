/*
 * Runs the repository and search-cache code against a real database server started once per test
 * class. MetaDatabase launches a server process on a random port with the schema and sample-data
 * scripts, waits until the port accepts connections, and points
 * RepositoryHelper.MetaConnectionString at it; xUnit shares that instance across the tests of
 * MetaDatabaseTests and disposes it after them. Rows and Associations read back what the code
 * under test wrote, the latter as word=weight pairs sorted by word. Since the tests share one
 * database, they use distinct table names or entity ids.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net.Sockets;
using System.Threading;
using ZALNOVIO.EngineLibrary;
using ZALNOVIO.EngineLibrary.SearchCache;
using ZALNOVIO.Library.ADORepository;
using Xunit;

/// <summary>Starts the SQL Server stand-in with 001's schema and its sample rows.</summary>
public class MetaDatabase : IDisposable
{
    private readonly Process server;

    public MetaDatabase()
    {
        // Climbs parent folders from the test binaries to the one holding the solution file, which
        // is the root for the server and script paths below.
        var root = AppDomain.CurrentDomain.BaseDirectory;
        while (!File.Exists(Path.Combine(root, "VMBackupSuite.sln"))) root = Path.GetDirectoryName(root.TrimEnd('/'));
        var dll = Directory.GetFiles(Path.Combine(root, "stubs/SqlServer/bin"), "SqlServer.dll", SearchOption.AllDirectories).First();
        // Next excludes its upper bound, so the port lies between 20000 and 39999.
        var port = new Random().Next(20000, 40000);
        server = Process.Start(new ProcessStartInfo("dotnet", string.Format("\"{0}\" {1} \"{2}\" \"{3}\"", dll, port,
            Path.Combine(root, "001_ZALNOVIOEngineLibrary/src/Database/MetaSchema.sql"), Path.Combine(root, "stubs/SqlServer/sample-data.sql")))
        { UseShellExecute = false, RedirectStandardOutput = true });
        // Polls every 100 ms; once attempt exceeds 100, that is on the 102nd refused connection
        // after about ten seconds, the SocketException is rethrown and the fixture fails.
        for (var attempt = 0; ; attempt++)
        {
            try { using (new TcpClient("127.0.0.1", port)) break; }
            catch (SocketException) { if (attempt > 100) throw; Thread.Sleep(100); }
        }
        // The property is static, so from here on every repository call in the process goes to
        // this server.
        RepositoryHelper.MetaConnectionString = "Server=127.0.0.1," + port + ";User Id=sa;Password=stand-in;Encrypt=false";
    }

    public List<object[]> Rows(string sql, int id)
    {
        var rows = new List<object[]>();
        using (var connection = new SqlConnection(RepositoryHelper.MetaConnectionString))
        using (var command = new SqlCommand(sql, connection))
        {
            command.Parameters.AddWithValue("@Id", id);
            connection.Open();
            using (var reader = command.ExecuteReader())
            {
                while (reader.Read())
                {
                    var row = new object[reader.FieldCount];
                    reader.GetValues(row);
                    rows.Add(row);
                }
            }
        }
        return rows;
    }

    public string Associations(int entityId)
    {
        return string.Join(" ", Rows("SELECT t.Word, a.Weight FROM SearchCacheAssociation a JOIN SearchCacheToken t ON t.Id = a.SearchCacheTokenId"
            + " WHERE a.EntityId = @Id ORDER BY t.Word", entityId).Select(r => r[0] + "=" + r[1]));
    }

    public void Dispose()
    {
        // Kills the server process once the class's tests are done.
        server.Kill();
    }
}

public class MetaDatabaseTests : IClassFixture<MetaDatabase>
{
    private readonly MetaDatabase database;

    public MetaDatabaseTests(MetaDatabase database)
    {
        this.database = database;
    }

    [Fact]
    public void MergeReturnsTheSameIdsForTheSameLogicAndNewIdsForNewLogic()
    {
        // The first two calls differ only in literals and must map to the same child and parent
        // ids; the third selects another column under the same parent and gets a new child id; the
        // fourth overload stores a query with no parent and returns only its id.
        var first = EngineRepositoryExtensions.MergeSQLServerNotableQuery_Cached(DateTime.Now, "", "SELECT a FROM merge_t WHERE id = 1", "EXEC merge_p @x = 1", 0);
        var again = EngineRepositoryExtensions.MergeSQLServerNotableQuery_Cached(DateTime.Now, "", "SELECT a FROM merge_t WHERE id = 2", "EXEC merge_p @x = 2", 0);
        var other = EngineRepositoryExtensions.MergeSQLServerNotableQuery_Cached(DateTime.Now, "", "SELECT b FROM merge_t WHERE id = 1", "EXEC merge_p @x = 1", 0);
        var alone = EngineRepositoryExtensions.MergeSQLServerNotableQuery_Cached(DateTime.Now, "SELECT a FROM merge_t WHERE id = 3", 0);

        Assert.True(first.HasParent);
        Assert.Equal(new[] { first.ParentId, first.ChildId }, new[] { again.ParentId, again.ChildId });
        Assert.Equal(first.ParentId, other.ParentId);
        Assert.NotEqual(first.ChildId, other.ChildId);
        Assert.NotEqual(first.ChildId, alone);
        Assert.Equal(new object[] { first.ParentId }, database.Rows("SELECT SQLServerNotableQueryParentId FROM SQLServerNotableQuery WHERE Id = @Id", first.ChildId).Single());
        // Every weight is 1 here: merge_t also yields merge from the underscore split, its
        // one-letter t is dropped, and the literal 3 is stripped.
        Assert.Equal("from=1 id=1 merge=1 merge_t=1 select=1 where=1", database.Associations(alone));
    }

    [Fact]
    public void MergeCutsTheStoredTextsAtTheMaximumQueryLength()
    {
        // The expected rows show that leading spaces are trimmed before both SQLText and
        // OriginalText are cut to 12 characters.
        var id = EngineRepositoryExtensions.MergeSQLServerNotableQuery_Cached(DateTime.Now, "  SELECT a_long_column_name FROM cut_table WHERE id = 12345  ", 12);

        Assert.Equal(new object[] { "SELECT a_lon", "SELECT a_lon" }, database.Rows("SELECT SQLText, OriginalText FROM SQLServerNotableQuery WHERE Id = @Id", id).Single());
    }

    [Fact]
    public void ReCacheReplacesTheEntitysAssociationsWithTheNewWeightedTokens()
    {
        // The second call replaces the first call's words entirely; Gamma and gamma fold into one
        // token with weight 2.
        Parser.ReCacheSingleEntity("SQLServerNotableQuery", 7001, "SELECT alpha FROM beta");
        Parser.ReCacheSingleEntity("SQLServerNotableQuery", 7001, "SELECT gamma, Gamma FROM delta");

        Assert.Equal("delta=1 from=1 gamma=2 select=1", database.Associations(7001));
    }

    [Fact]
    public void CacheAllEntitiesRebuildsTheAssociationsOfEveryStoredQuery()
    {
        var id = EngineRepositoryExtensions.MergeSQLServerNotableQuery_Cached(DateTime.Now, "SELECT OrderId FROM Orders", 0);
        Parser.ReCacheSingleEntity("SQLServerNotableQuery", id, "stale words");

        Parser.CacheAllEntities("SQLServerNotableQuery");

        // OrderId yields orderid plus the split words order and id, and Orders stays a token of
        // its own; the stale words seeded above must be gone after the rebuild.
        Assert.Equal("from=1 id=1 order=1 orderid=1 orders=1 select=1", database.Associations(id));
        Assert.DoesNotContain("stale", database.Associations(id));
        // Every stored query with a positive id must end up with associations; ids below 7000
        // leave out entities other tests cache directly, such as 7001.
        Assert.Equal(database.Rows("SELECT COUNT(*) FROM SQLServerNotableQuery WHERE Id > @Id", 0).Single()[0],
            database.Rows("SELECT COUNT(DISTINCT EntityId) FROM SearchCacheAssociation WHERE EntityId < @Id", 7000).Single()[0]);
    }

    [Fact]
    public void PingAnswersFalseForAnUnknownComputerOrAFailedConnectionAndNullWithoutAnAttempt()
    {
        // An unknown id gives false rather than an exception, computer 1 fails both attempts, and
        // with zero attempts there is no try at all, so the result is null instead of false.
        Assert.False(ZALNOVIOEngineUtilities.PingComputer(424242, 1));
        Assert.False(ZALNOVIOEngineUtilities.PingComputer(1, 2));
        Assert.Null(ZALNOVIOEngineUtilities.PingComputer(1, 0));
    }
}
