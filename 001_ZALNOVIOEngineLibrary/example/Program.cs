using System;
using ZALNOVIO.EngineLibrary;
using ZALNOVIO.EngineLibrary.SearchCache;

// Prints the logic hash and sanitized text of a SQL statement, and the search tokens of that text.
// Usage: Example.exe "<sql>" [salt]
class Program
{
    static int Main(string[] args)
    {
        if (args.Length < 1)
        {
            Console.WriteLine("Usage: Example.exe \"<sql>\" [salt]");
            return 2;
        }
        string sanitized;
        var hash = SQLStatementLogicHashUtility.Calculate(args[0], out sanitized, args.Length > 1 ? args[1] : null);
        Console.WriteLine("Hash:      " + BitConverter.ToString(hash));
        Console.WriteLine("Sanitized: " + sanitized);
        Console.WriteLine("Tokens:    " + string.Join(" ", Parser.Tokenize(Parser.StripFormatting(sanitized))));
        return 0;
    }
}
