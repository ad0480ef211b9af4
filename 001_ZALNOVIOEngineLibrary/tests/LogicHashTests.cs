/*
 * Checks SQLStatementLogicHashUtility.Calculate by its results: statements differing only in
 * literal values, whitespace, comments, aliases or type lengths hash alike, while another column
 * or table hashes differently. It also pins what callers see of the hash: 10 bytes starting with 1
 * and 0, 20 bytes with a non-blank salt, 6 bytes for FETCH API_CURSOR statements, and literals
 * shown as ? in the sanitized text.
 */
using System;
using ZALNOVIO.EngineLibrary;
using Xunit;

public class LogicHashTests
{
    private static string Hex(string sql, string salt = null)
    {
        // Hashes are compared as hyphenated hex text, so a failing assertion prints readable
        // values.
        return BitConverter.ToString(SQLStatementLogicHashUtility.Calculate(sql, salt));
    }

    [Theory]
    [InlineData("SELECT a FROM t WHERE id = 5", "SELECT a FROM t WHERE id = 42")]
    [InlineData("SELECT a FROM t WHERE name = 'x'", "SELECT a FROM t WHERE name = 'another name'")]
    [InlineData("SELECT a FROM t WHERE id = 5", "SELECT   a\r\n FROM t /* why */ WHERE id = 5 -- done\n")]
    [InlineData("SELECT o.a FROM t o JOIN u ON u.id = o.id", "SELECT x.a FROM t AS x JOIN u ON u.id = x.id")]
    [InlineData("SELECT CAST(a AS varchar(10)) FROM t", "SELECT CAST(a AS varchar(200)) FROM t")]
    [InlineData("SELECT d.a FROM (SELECT a FROM t) d", "SELECT e.a FROM (SELECT a FROM t) e")]
    [InlineData("SELECT a FROM t WHERE x = 1 AND y IN (SELECT b FROM u WHERE z = 2)", "SELECT a FROM t WHERE x = 12345 AND y IN (SELECT b FROM u WHERE z = 2)")]
    public void EquivalentStatementsHashTheSame(string first, string second)
    {
        Assert.Equal(Hex(first), Hex(second));
    }

    [Theory]
    [InlineData("SELECT a FROM t WHERE id = 5", "SELECT b FROM t WHERE id = 5")]
    [InlineData("SELECT a FROM t WHERE id = 5", "SELECT a FROM u WHERE id = 5")]
    [InlineData("SELECT a FROM t WHERE id = 5", "SELECT a FROM t WHERE code = 5")]
    public void AnotherColumnOrTableHashesDifferently(string first, string second)
    {
        Assert.NotEqual(Hex(first), Hex(second));
    }

    [Fact]
    public void HashIsVersionAndSumAndSanitizedTextHasPlaceholders()
    {
        string sanitized;
        var hash = SQLStatementLogicHashUtility.Calculate("SELECT a FROM t WHERE id = 5 AND name = 'x'", out sanitized);

        Assert.Equal(10, hash.Length);
        Assert.Equal(new byte[] { 1, 0 }, new[] { hash[0], hash[1] });
        Assert.Equal("SELECT a FROM t WHERE id = ? AND name = ?", sanitized);
    }

    [Fact]
    public void SaltGivesAnotherHashButABlankSaltDoesNot()
    {
        var plain = Hex("SELECT a FROM t");

        // A salt of only spaces counts as no salt, while two different non-blank salts give two
        // different hashes.
        Assert.Equal(plain, Hex("SELECT a FROM t", "  "));
        Assert.NotEqual(plain, Hex("SELECT a FROM t", "plan-1"));
        Assert.NotEqual(Hex("SELECT a FROM t", "plan-1"), Hex("SELECT a FROM t", "plan-2"));
        Assert.Equal(20, SQLStatementLogicHashUtility.Calculate("SELECT a FROM t", "plan-1").Length);
    }

    [Fact]
    public void FetchApiCursorStatementsShareOneShortHash()
    {
        string sanitized;
        // Surrounding spaces and the cursor number are dropped, so every cursor number shares one
        // 6-byte hash; keyword case still matters, since lower-case fetch hashes differently.
        var hash = SQLStatementLogicHashUtility.Calculate("  FETCH API_CURSOR0000000000000001 ", out sanitized);

        Assert.Equal("FETCH API_CURSOR ?", sanitized);
        Assert.Equal(6, hash.Length);
        Assert.Equal(BitConverter.ToString(hash), Hex("FETCH API_CURSOR0000000000000999"));
        Assert.NotEqual(BitConverter.ToString(hash), Hex("fetch API_CURSOR0000000000000001"));
    }

    [Theory]
    [InlineData(null)]
    [InlineData("plan-1")]
    public void BothOverloadsAgree(string salt)
    {
        string sanitized;
        var sql = "UPDATE t SET a = 1 WHERE b = 'x'";

        // Assert.Equal compares the arrays element by element, so both overloads must give the
        // same bytes for a null and for a set salt.
        Assert.Equal(SQLStatementLogicHashUtility.Calculate(sql, out sanitized, salt), SQLStatementLogicHashUtility.Calculate(sql, salt));
    }
}
