// Stand-in for Microsoft.SqlServer.Management.SqlParser, which no registry here serves. It has only
// the members that ZALNOVIO.EngineLibrary.SQLStatementLogicHashCore uses and hands the parsing to
// Microsoft.SqlServer.TransactSql.ScriptDom, mapping its tree and tokens onto the SqlCodeDom nodes
// and the token ids that the fingerprint code names.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using Microsoft.SqlServer.Management.SqlParser.SqlCodeDom;
using Microsoft.SqlServer.TransactSql.ScriptDom;

namespace Microsoft.SqlServer.Management.SqlParser.Parser
{
    public class Location
    {
        public Location(int offset) { Offset = offset; }

        public int Offset { get; private set; }
    }

    public class Token
    {
        public int Id { get; internal set; }
        public string Text { get; internal set; }
        public Location StartLocation { get; internal set; }
        public Location EndLocation { get; internal set; }
    }

    public class ParseOptions
    {
        public bool IsErrorRecoveryEnabled { get; set; }
    }

    /// <summary>
    /// The real ParseResult also carries the parse errors; here ScriptDom's errors are dropped, so
    /// text that fails to parse gives a script with its tokens but fewer or no batches.
    /// </summary>
    public class ParseResult
    {
        public SqlScript Script { get; internal set; }
    }

    public static class Parser
    {
        private static readonly Dictionary<Type, PropertyInfo[]> childProperties = new Dictionary<Type, PropertyInfo[]>();

        public static ParseResult Parse(string sql)
        {
            return Parse(sql, new ParseOptions());
        }

        /// <summary>
        /// The returned script holds every token of the text and the batches ScriptDom could parse.
        /// </summary>
        public static ParseResult Parse(string sql, ParseOptions parseOptions)
        {
            // ScriptDom stops lexing at '?', which the scrubbed text holds in place of values; an
            // underscore of the same length lexes as a name, and token texts come from sql itself.
            var lexable = sql.Replace('?', '_');
            var parser = new TSql160Parser(true);
            IList<ParseError> errors;
            var script = new SqlScript
            {
                StartLocation = new Location(0),
                Length = sql.Length,
                Tokens = parser.GetTokenStream(new StringReader(lexable), out errors)
                    .Where(t => t.TokenType != TSqlTokenType.EndOfFile)
                    .Select(t => ToToken(t, sql)).ToList()
            };
            var parsed = parser.Parse(new StringReader(lexable), out errors) as TSqlScript;
            if (parsed != null)
            {
                var seen = new HashSet<TSqlFragment>();
                foreach (var batch in parsed.Batches)
                {
                    script.batches.AddRange(Convert(batch, sql, seen).OfType<SqlBatch>());
                }
            }
            return new ParseResult { Script = script };
        }

        private static int TokenId(TSqlTokenType type)
        {
            switch (type)
            {
                case TSqlTokenType.WhiteSpace: return 942;
                case TSqlTokenType.SingleLineComment: return 943;
                case TSqlTokenType.MultilineComment: return 944;
                case TSqlTokenType.As: return 203;
                case TSqlTokenType.Integer: return 182;
                // Every other kind is moved clear of the ids above.
                default: return 1000 + (int)type;
            }
        }

        private static Token ToToken(TSqlParserToken token, string sql)
        {
            return new Token
            {
                Id = TokenId(token.TokenType),
                Text = sql.Substring(token.Offset, token.Text.Length),
                StartLocation = new Location(token.Offset),
                EndLocation = new Location(token.Offset + token.Text.Length)
            };
        }

        private static List<Token> TokensOf(TSqlFragment fragment, string sql)
        {
            var tokens = new List<Token>();
            for (var i = fragment.FirstTokenIndex; i <= fragment.LastTokenIndex && i >= 0; i++)
            {
                tokens.Add(ToToken(fragment.ScriptTokenStream[i], sql));
            }
            return tokens;
        }

        private static SqlIdentifier AliasOf(Identifier alias, string sql)
        {
            return alias == null ? null : new SqlIdentifier { StartLocation = new Location(alias.StartOffset), Length = alias.FragmentLength, Tokens = TokensOf(alias, sql) };
        }

        /// <summary>The node that stands for a fragment, or null when the fragment is only walked through.</summary>
        private static SqlCodeObject NodeFor(TSqlFragment fragment, string sql)
        {
            if (fragment is TSqlBatch) return new SqlBatch();
            if (fragment is TSqlStatement) return new SqlStatement();
            if (fragment is WhereClause) return new SqlWhereClause();
            if (fragment is IntegerLiteral || fragment is NumericLiteral || fragment is RealLiteral || fragment is MoneyLiteral
                || fragment is StringLiteral || fragment is BinaryLiteral) return new SqlLiteralExpression();
            if (fragment is NamedTableReference) return new SqlTableRefExpression { Alias = AliasOf(((NamedTableReference)fragment).Alias, sql) };
            if (fragment is QueryDerivedTable) return new SqlDerivedTableExpression { Alias = AliasOf(((QueryDerivedTable)fragment).Alias, sql) };
            var column = fragment as SelectScalarExpression;
            if (column != null) return new SqlSelectScalarExpression { Alias = AliasOf(column.ColumnName == null ? null : column.ColumnName.Identifier, sql) };
            if (fragment is DataTypeReference) return new SqlDataTypeSpecification { Tokens = TokensOf(fragment, sql) };
            return null;
        }

        private static IEnumerable<SqlCodeObject> Convert(TSqlFragment fragment, string sql, HashSet<TSqlFragment> seen)
        {
            if (!seen.Add(fragment)) return Enumerable.Empty<SqlCodeObject>();
            var node = NodeFor(fragment, sql);
            // A data type's sizes are rewritten from its tokens, so they are not also visited as literals.
            var children = node is SqlDataTypeSpecification
                ? new List<SqlCodeObject>()
                : ChildFragments(fragment).OrderBy(f => f.StartOffset).SelectMany(f => Convert(f, sql, seen)).ToList();
            if (node == null) return children;
            node.StartLocation = new Location(fragment.StartOffset);
            node.Length = fragment.FragmentLength;
            node.children.AddRange(children);
            return new[] { node };
        }

        private static IEnumerable<TSqlFragment> ChildFragments(TSqlFragment fragment)
        {
            PropertyInfo[] properties;
            lock (childProperties)
            {
                var type = fragment.GetType();
                if (!childProperties.TryGetValue(type, out properties))
                {
                    properties = type.GetProperties(BindingFlags.Public | BindingFlags.Instance)
                        .Where(p => p.GetIndexParameters().Length == 0
                            && (typeof(TSqlFragment).IsAssignableFrom(p.PropertyType)
                                || (p.PropertyType.IsGenericType && typeof(TSqlFragment).IsAssignableFrom(p.PropertyType.GetGenericArguments()[0]))))
                        .ToArray();
                    childProperties[type] = properties;
                }
            }
            foreach (var property in properties)
            {
                var value = property.GetValue(fragment);
                var single = value as TSqlFragment;
                if (single != null)
                {
                    yield return single;
                }
                else if (value is IEnumerable)
                {
                    foreach (var item in ((IEnumerable)value).OfType<TSqlFragment>()) yield return item;
                }
            }
        }
    }
}
