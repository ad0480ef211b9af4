/*
 * Pins the text steps applied before search tokens are stored: StripFormatting removes comments,
 * string literals, digits and punctuation; SplitCamelCase breaks words at case changes and
 * underscores; Tokenize drops words such as as and and, drops one-letter words, and appends
 * lower-case parts of camel-case words.
 */
using ZALNOVIO.EngineLibrary.SearchCache;
using Xunit;

public class SearchTextTests
{
    [Fact]
    public void StripFormattingRemovesCommentsStringsAndOtherCharacters()
    {
        var text = "SELECT  col_1, [Name] /* block\n comment */ FROM dbo.T WHERE x = 'it''s' AND y = 'z' -- line\n AND @p > 3 -- trailing";

        // Digits go as well: col_1 keeps only col_, and 3 vanishes.
        Assert.Equal("SELECT col_ Name FROM dbo T WHERE x AND y AND @p", Parser.StripFormatting(text));
    }

    [Fact]
    public void SplitCamelCaseSplitsCaseChangesAndUnderscores()
    {
        Assert.Equal("Get User Name", Parser.SplitCamelCase("GetUserName"));
        Assert.Equal("SQL Server", Parser.SplitCamelCase("SQLServer"));
        Assert.Equal("last name", Parser.SplitCamelCase("last_name"));
    }

    [Fact]
    public void TokenizeDropsExclusionsAndOneLetterWordsAndAddsCamelCaseBonusWords()
    {
        var tokens = Parser.Tokenize("SELECT x as GetUserName and AND t");

        Assert.Equal(new[] { "SELECT", "GetUserName", "get", "user", "name" }, tokens);
    }
}
