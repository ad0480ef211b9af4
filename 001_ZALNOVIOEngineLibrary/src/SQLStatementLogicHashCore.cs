/*
 * Reduces a T-SQL text to a byte fingerprint in which literal values, parameter names, table and
 * column aliases, comments and spacing are replaced or dropped before hashing, and also returns
 * the normalized text. CalculateHash parses the text and walks the tree through the Visit
 * overloads. Most overloads only recurse through IterateChildren, while a few overwrite literals,
 * alias tokens and integer tokens of data types in FullSql with same-length padding and collect
 * WHERE clauses and alias names. Two tasks then hash the result: one hashes the statement outside
 * its WHERE clauses, the other the clauses themselves, and the two sums are added. The collected
 * state lives in instance fields that CalculateHash clears at its start and end, so calls on one
 * instance have to run one after another.
 */
namespace ZALNOVIO.EngineLibrary
{
    using Microsoft.SqlServer.Management.SqlParser.Parser;
    using Microsoft.SqlServer.Management.SqlParser.SqlCodeDom;
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Runtime.CompilerServices;
    using System.Text;
    using System.Text.RegularExpressions;
    using System.Threading.Tasks;

    /// <summary>
    /// Implements both parser visitor interfaces, so an Accept call on any parsed node dispatches
    /// back to the Visit overload for its type here; IDisposable only releases the two collections.
    /// </summary>
    internal class SQLStatementLogicHashCore :
        ISqlCodeObjectVisitor,
        ISqlStatementVisitor,
        IDisposable
    {
        /// <summary>
        /// Token Id dropped from both hash sums, together with the ids in the next two fields and
        /// TokenAsType; a token with any of these ids adds nothing to either sum.
        /// </summary>
        private static int LexWhiteTokenType = 942;

        private static int LexMultilineCommentType = 944;

        private static int LexEndOfLineCommentType = 943;

        /// <summary>
        /// Tokens with this id are also filtered out of both sums.
        /// </summary>
        private static int TokenAsType = 203;

        /// <summary>
        /// Id that the SqlDataTypeSpecification visit looks for among a type's tokens; each
        /// matching token is overwritten with '?' plus padding.
        /// </summary>
        private static int TokenIntegerType = 182;

        /// <summary>
        /// Filler written wherever visited text is blanked or shortened, so every rewrite of
        /// FullSql keeps the text's length and offsets from the parse stay valid. ScrubbSql and the
        /// WHERE pass strip it out again, so it never reaches scrubbedSql or a hashed token.
        /// </summary>
        private static char paddingCharacter = (char)27;

        /// <summary>
        /// Set by Dispose(bool) so a second Dispose call does nothing.
        /// </summary>
        private bool disposedValue;

        private static Regex parameterRegex = new Regex("@(?:[\\w._$]+|([\'\"]).*?(?(1)\\1|))", RegexOptions.Compiled | RegexOptions.IgnoreCase);

        /// <summary>
        /// Matches 'as' in any case with one whitespace character on each side, so 'a AS b' turns
        /// into 'a b'; inside a word such as 'class' there is no whitespace before the 'a', so no
        /// match occurs.
        /// </summary>
        private static Regex asRegex = new Regex("\\sas\\s", RegexOptions.Compiled | RegexOptions.IgnoreCase);

        /// <summary>
        /// Matches a block comment, including block comments nested one level deep inside it
        /// through the atomic groups, or a '--' comment through its line break. Singleline lets '.'
        /// cross line breaks inside a block comment. A '--' comment counts only when a newline
        /// follows it, so one at the very end of the trimmed text stays.
        /// </summary>
        private static Regex commentsRegex = new Regex("/\\*(?>(?:(?!\\*/|/\\*).)*)(?>(?:/\\*(?>(?:(?!\\*/|/\\*).)*)\\*/(?>(?:(?!\\*/|/\\*).)*))*).*?\\*/|--.*?\\r?[\\n]", RegexOptions.Compiled | RegexOptions.Singleline);

        /// <summary>
        /// Needs whitespace before the comma and takes one whitespace character after it: 'a , b'
        /// becomes 'a,b', while 'a, b' has no blank before the comma and stays as it is.
        /// </summary>
        private static Regex commaWhitespaceRegex = new Regex("\\s+,\\s", RegexOptions.Compiled);

        /// <summary>
        /// Matches a run of single quotes not preceded by a backslash, then the text up to the next
        /// repeat of that same run, then the run again; ScrubbSql replaces each match with '?' in
        /// quotes, so 'abc' and 'x' both become '?' in quotes.
        /// </summary>
        private static Regex stringLiteralsRegex = new Regex("((?<![\\\\])\'+)((?:.(?!(?<![\\\\])\\1))*.?)\\1", RegexOptions.Compiled);

        /// <summary>
        /// Matches an optional minus sign and a digit run that begins at a word boundary: '42' and
        /// '-5' become '?', but the digit in 'col1' follows a word character, has no boundary
        /// before it, and stays.
        /// </summary>
        private static Regex stringRemovePositiveAndNegativeNumbers = new Regex("-?\\b[0-9]+", RegexOptions.Compiled);

        /// <summary>
        /// Working copy of the trimmed input. The visit overloads overwrite parts of it in place
        /// with text of equal length, the WHERE pass then compacts each clause within its span, and
        /// the final state is scrubbed into scrubbedSql. Keeping the length fixed is what lets
        /// offsets from the first parse index into this string.
        /// </summary>
        private string FullSql { get; set; }

        /// <summary>
        /// Set to 1 by the constructor; its bytes lead every returned hash.
        /// </summary>
        public short Version { get; private set; }

        /// <summary>
        /// BitConverter output of Version: two bytes in the machine's byte order.
        /// </summary>
        public byte[] VersionBytes { get; private set; }

        /// <summary>
        /// Distinct alias texts met during the visit; CalculateHash builds from them the pattern
        /// that strips 'alias.' qualifiers.
        /// </summary>
        private HashSet<string> AliasTokens = new HashSet<string>();

        /// <summary>
        /// WHERE clause nodes in visit order; both hashing tasks read their spans by start offset
        /// and length.
        /// </summary>
        private List<SqlWhereClause> WhereClauses = new List<SqlWhereClause>();

        public SQLStatementLogicHashCore()
        {
            this.Version = 1;
            this.VersionBytes = BitConverter.GetBytes(Version);
        }

        /// <summary>
        /// Returns 10 bytes on the main path: the two Version bytes, then the 8 bytes of a long
        /// that is the structure sum plus the WHERE sum; scrubbedSql receives the normalized text.
        /// The FETCH API_CURSOR shortcut returns 6 bytes instead. The visit, the building of the
        /// alias pattern and the two tasks have to run in that order, because the tasks read
        /// FullSql and WhereClauses as the visit left them.
        /// </summary>
        public byte[] CalculateHash(
            string sql,
            out string scrubbedSql)
        {
            // Null becomes empty, and trimming means leading or trailing blanks and line breaks
            // never change the result.
            sql = (sql ?? string.Empty).Trim();
            // Text starting with this prefix, compared case-sensitively, gets one fixed scrubbed
            // form and skips parsing, so any two such statements hashed in one process get the
            // same bytes.
            if (sql.StartsWith("FETCH API_CURSOR"))
            {
                scrubbedSql = "FETCH API_CURSOR ?";
                // Two Version bytes plus the four bytes of an int hash code, six bytes in all,
                // unlike the ten bytes of the main path.
                return this.VersionBytes.Concat(BitConverter.GetBytes(scrubbedSql.GetHashCode())).ToArray<byte>();
            }
            // Clearing first keeps aliases and clauses left by an earlier call out of this result,
            // including a call that threw before the clears at its end.
            this.WhereClauses.Clear();
            this.AliasTokens.Clear();
            this.FullSql = sql;
            // Used by the re-parses inside both tasks; the visit parse below calls the
            // one-argument Parse.
            ParseOptions parseOptions = new ParseOptions
            {
                IsErrorRecoveryEnabled = false
            };
            // Each batch's Accept dispatches into the Visit overloads, which rewrite FullSql while
            // the tree keeps offsets into the text as it was parsed; this only works because every
            // rewrite keeps the length.
            foreach (SqlBatch batch in Parser.Parse(this.FullSql).Script.Batches)
            {
                batch.Accept(this);
            }
            // One alternation with a branch per recorded alias, used by both ScrubbSql calls
            // below.
            StringBuilder regex = new StringBuilder();
            bool first = true;
            foreach (string aliasToken in this.AliasTokens)
            {
                if (!first)
                {
                    regex.Append("|");
                }
                else
                {
                    first = false;
                }
                // Square brackets are escaped so a bracketed alias such as '[o]' is matched
                // literally and not read as a character class; other characters go into the
                // pattern as they are.
                string escapedAlias = aliasToken.Replace("[", "\\[").Replace("]", "\\]");
                // A branch needs a blank, comma or '(' just before the alias, then allows closing
                // parentheses, blanks and one or more dots. For alias 'o' the branch is
                // '(?<=[\s,\(])o\)*\s*\.+', which removes 'o.' from ' o.Id' and leaves ' Id'; the
                // lookbehind character itself stays.
                regex.Append(string.Concat("(?<=[\\s,\\(])", escapedAlias, "\\)*\\s*\\.+"));
            }
            // Structure hash. WHERE clause spans in a local copy of the visited text are blanked
            // with padding, so their contents do not count here. The text is then scrubbed,
            // re-tokenized, and the string hashes of the remaining tokens are added up.
            string visitedSql = this.FullSql;
            // Both tasks are created unstarted, so they can be built first and then started
            // together below.
            Task<long> logicTask = new Task<long>(() =>
            {
                long sum = 0;
                string structureSql = visitedSql;
                // Clauses are blanked in visit order; a nested clause lies inside an outer one
                // that is already padding, so blanking it again changes nothing.
                foreach (SqlWhereClause sqlWhereClause in WhereClauses)
                {
                    // Removing the span and inserting a padding run of the same length leaves
                    // every later offset in place, so the next clause's StartLocation still points
                    // at its own text.
                    structureSql = structureSql.Remove(sqlWhereClause.StartLocation.Offset, sqlWhereClause.Length).
                        Insert(sqlWhereClause.StartLocation.Offset, string.Empty.PadRight(sqlWhereClause.Length, SQLStatementLogicHashCore.paddingCharacter));
                }
                // Scrubbing comes before re-tokenizing, so parameters, quoted literals, comments
                // and alias qualifiers are already '?' or gone when the tokens are hashed.
                structureSql = this.ScrubbSql(structureSql, regex.ToString());
                // Only the token stream of this re-parse is used, and the filter below drops the
                // excluded ids.
                foreach (Token token in Parser.Parse(structureSql, parseOptions).Script.Tokens.Where<Token>((Token x) =>
                {
                    // The same filter is used in the WHERE pass, so both sums count the same kinds
                    // of tokens.
                    int id = x.Id;
                    if (id == SQLStatementLogicHashCore.LexWhiteTokenType || id == SQLStatementLogicHashCore.LexMultilineCommentType || id == SQLStatementLogicHashCore.LexEndOfLineCommentType)
                    {
                        return false;
                    }
                    return x.Id != SQLStatementLogicHashCore.TokenAsType;
                }).ToList<Token>())
                {
                    // Adding the hashes makes the sum independent of token order, so 'SELECT a, b'
                    // and 'SELECT b, a' give the same structure sum. A long holds the sum of more
                    // than four billion int values (2^63 / 2^31 = 2^32) without overflow.
                    sum += token.Text.GetHashCode();
                }
                return sum;
            });
            // WHERE clause hash. Each clause's text, with padding stripped, is tokenized and its
            // token hashes are added. The factor 17 keeps a token inside a WHERE clause from
            // counting the same as the same token elsewhere. The clauses are taken innermost
            // first (the visit records an outer clause before the clauses nested in it), so a
            // clause is read before the clause around it is compacted.
            Task<long> litTask = new Task<long>(() =>
            {
                long sum = 0;
                foreach (SqlWhereClause sqlWhereClause in Enumerable.Reverse(WhereClauses))
                {
                    // The clause text comes from FullSql as the visit left it, so its literals are
                    // already '?'. A span holding 'Id = 42' was stored as 'Id = ?' plus one
                    // padding character, and it is read here as 'Id = ?'.
                    string clauseSql = this.FullSql.Substring(sqlWhereClause.StartLocation.Offset, sqlWhereClause.Length).
                        Replace(SQLStatementLogicHashCore.paddingCharacter.ToString(), string.Empty);
                    // The clause is written back padded to its original length, which keeps
                    // offsets valid for any later clause that is not nested in it.
                    this.FullSql = this.FullSql.Remove(sqlWhereClause.StartLocation.Offset, sqlWhereClause.Length).
                        Insert(sqlWhereClause.StartLocation.Offset, clauseSql.PadRight(sqlWhereClause.Length, SQLStatementLogicHashCore.paddingCharacter));
                    // Only the clause is re-parsed for its tokens. No ScrubbSql runs on this text,
                    // so parameter names and alias qualifiers inside a clause reach the sum as
                    // written.
                    foreach (Token token in Parser.Parse(clauseSql, parseOptions).Script.Tokens.Where<Token>((Token x) =>
                    {
                        int id = x.Id;
                        if (id == SQLStatementLogicHashCore.LexWhiteTokenType || id == SQLStatementLogicHashCore.LexMultilineCommentType || id == SQLStatementLogicHashCore.LexEndOfLineCommentType)
                        {
                            return false;
                        }
                        return x.Id != SQLStatementLogicHashCore.TokenAsType;
                    }).ToList<Token>())
                    {
                        // The multiplication is int arithmetic and wraps in the default unchecked
                        // context before it is widened to long: a hash of 200,000,000 times 17 is
                        // 3,400,000,000, which wraps to -894,967,296.
                        sum += token.Text.GetHashCode() * 17;
                    }
                }
                return sum;
            });
            // logicTask reads only the visitedSql snapshot while litTask rewrites FullSql, so the
            // two can run at once; both only read WhereClauses. If either task throws, WaitAll
            // throws an AggregateException and the clears at the end are skipped.
            logicTask.Start();
            litTask.Start();
            Task.WaitAll(new Task[] { litTask, logicTask });
            // Long addition, unchecked by default, so an overflowing total wraps instead of
            // throwing.
            long total = litTask.Result + logicTask.Result;
            // Scrubbed from FullSql after the WHERE pass, so it shows the visit's '?'
            // replacements; that pass only removed padding inside clauses, which ScrubbSql strips
            // anyway.
            scrubbedSql = this.ScrubbSql(this.FullSql, regex.ToString());
            // Cleared here as well as at the start, so the instance holds no node references
            // between calls.
            this.WhereClauses.Clear();
            this.AliasTokens.Clear();
            // BitConverter writes the long in the machine's byte order, so the same statement
            // yields differently ordered bytes on big-endian and little-endian hosts.
            byte[] totalBytes = BitConverter.GetBytes(total);
            return this.VersionBytes.Concat(totalBytes).ToArray<byte>();
        }

        /// <summary>
        /// Applies a fixed sequence of regex rewrites and returns the result; several steps rely on
        /// the ones before them.
        /// </summary>
        private string ScrubbSql(
            string sql,
            string aliasRegexString)
        {
            // Parameters go first, so a quoted parameter such as '@' followed by 'a b' in single
            // quotes becomes '@?' before the literal rule could turn its quotes into a quoted '?'.
            string scrubbed = SQLStatementLogicHashCore.parameterRegex.Replace(sql, "@?");
            // Padding left by the visits and by the WHERE pass comes out next, so the rules after
            // this one see 'x = ?' without filler after it.
            scrubbed = scrubbed.Replace(paddingCharacter.ToString(), string.Empty);
            // Each 'as' between blanks becomes one blank, so 'a AS b' and 'a b' scrub alike.
            scrubbed = SQLStatementLogicHashCore.asRegex.Replace(scrubbed, " ");
            scrubbed = SQLStatementLogicHashCore.commaWhitespaceRegex.Replace(scrubbed, ",");
            // Comments are removed before the literal rule, so a quote inside a comment cannot
            // pair with a quote outside it.
            scrubbed = SQLStatementLogicHashCore.commentsRegex.Replace(scrubbed, string.Empty);
            // Literals the visit replaced are already a bare '?'; any quoted text left becomes '?'
            // in quotes.
            scrubbed = SQLStatementLogicHashCore.stringLiteralsRegex.Replace(scrubbed, "\'?\'");
            // Strips 'alias.' qualifiers with the pattern built in CalculateHash; IgnoreCase means
            // 'O.Id' loses 'O.' for the recorded alias 'o' too.
            scrubbed = Regex.Replace(scrubbed, aliasRegexString, string.Empty, RegexOptions.IgnoreCase);
            // Numbers come last, after the literal rule, so digits that stood inside quotes were
            // already replaced together with their literal.
            scrubbed = SQLStatementLogicHashCore.stringRemovePositiveAndNegativeNumbers.Replace(scrubbed, "?");
            return scrubbed;
        }

        /// <summary>
        /// Pre-order walk: each child's Accept calls back into the overload for its node type,
        /// which calls this method for its own children, so a parent's rewrite of FullSql happens
        /// before its children's.
        /// </summary>
        private void IterateChildren(
            SqlCodeObject codeObject)
        {
            foreach (SqlCodeObject sqlCodeObject in codeObject.Children)
            {
                sqlCodeObject.Accept(this);
            }
        }

        /// <summary>
        /// Like most overloads, this one only recurses; only the overloads for literals, table,
        /// column and derived-table aliases, data type specifications and WHERE clauses change
        /// state.
        /// </summary>
        public void Visit(
            SqlAllowPageLocksIndexOption codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlAssignment codeObject)
        {
            this.IterateChildren(codeObject);
        }

        /// <summary>
        /// Start of the walk from CalculateHash; from here every node reaches its overload through
        /// IterateChildren.
        /// </summary>
        public void Visit(
            SqlBatch codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlBinaryBooleanExpression codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlBinaryQueryExpression codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlBooleanExpression codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlBuiltinScalarFunctionCallExpression codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlChangeTrackingContext codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlClrAssemblySpecifier codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlClrFunctionBodyDefinition codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlCollateScalarExpression codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlColumnAssignment codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlColumnDefinition codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlColumnRefExpression codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlComparisonBooleanExpression codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlComputedColumnDefinition codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlConstraint codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlCreateUserOption codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlCursorOption codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlCursorVariableRefExpression codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlDataType codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlDdlTriggerDefinition codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlDefaultValuesInsertSource codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlDeleteSpecification codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlDmlSpecificationTableSource codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlDropExistingIndexOption codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlExecuteAsClause codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlFillFactorIndexOption codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlForBrowseClause codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlForXmlAutoClause codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlForXmlDirective codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlForXmlPathClause codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlFromClause codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlFullTextColumn codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlGlobalScalarVariableRefExpression codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlGrandTotalGroupingSet codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlGroupBySets codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlHavingClause codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlIdentityFunctionCallExpression codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlInBooleanExpression codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlInBooleanExpressionQueryValue codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlIndexHint codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlInlineIndexConstraint codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlInlineTableRelationalFunctionDefinition codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlInsertMergeAction codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlIntoClause codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlLargeDataStorageInformation codeObject)
        {
            this.IterateChildren(codeObject);
        }

        /// <summary>
        /// Every literal node is overwritten with '?' followed by padding up to the literal's own
        /// length: '12345' and the quoted 'abc', five characters each, become '?' plus four padding
        /// characters. After ScrubbSql only '?' is left, so statements that differ only in literal
        /// values produce the same text.
        /// </summary>
        public void Visit(
            SqlLiteralExpression codeObject)
        {
            int length = codeObject.Length;
            string replacement = "?".PadRight(length, SQLStatementLogicHashCore.paddingCharacter);
            this.FullSql = this.FullSql.Remove(codeObject.StartLocation.Offset, length).Insert(codeObject.StartLocation.Offset, replacement);
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlMaxDegreeOfParallelismIndexOption codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlMergeSpecification codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlModuleCalledOnNullInputOption codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlModuleExecuteAsOption codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlModuleOption codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlModuleReturnsNullOnNullInputOption codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlModuleViewMetadataOption codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlMultistatementTableRelationalFunctionDefinition codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlQueryExpression codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlTableExpression codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlObjectReference codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlResumableIndexOption codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlCompressionDelayIndexOption codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlOffsetFetchClause codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlOrderByItem codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlOutputIntoClause codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlParameterDeclaration codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlPivotTableExpression codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlStorageSpecification codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlQualifiedJoinTableExpression codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlQueryWithClause codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlRowConstructorExpression codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlScalarFunctionReturnType codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlScalarRelationalFunctionDefinition codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlScalarVariableAssignment codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlScript codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlSearchedWhenClause codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlSelectIntoClause codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlSelectSpecification codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlSelectStarExpression codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlSetClause codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlSimpleGroupByItem codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlSimpleOrderByItem codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlSortedDataIndexOption codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlSortInTempDbIndexOption codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlStatisticsNoRecomputeIndexOption codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlTableClrFunctionDefinition codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlTableConstructorInsertSource codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlTableFunctionReturnType codeObject)
        {
            this.IterateChildren(codeObject);
        }

        /// <summary>
        /// Each alias token is blanked in place and its text recorded; a table reference without an
        /// alias only recurses. With 'FROM Orders o' and 'o.Id', the alias vanishes here and 'o.'
        /// vanishes later through the alias pattern, so the same query written with alias 'x'
        /// scrubs to the same text.
        /// </summary>
        public void Visit(
            SqlTableRefExpression codeObject)
        {
            if (codeObject.Alias != null)
            {
                foreach (Token token in codeObject.Alias.Tokens)
                {
                    // The padding length comes from the token's end and start offsets, so it
                    // covers exactly the alias characters and keeps FullSql's length.
                    int length = token.EndLocation.Offset - token.StartLocation.Offset;
                    string replacement = string.Empty.PadRight(length, SQLStatementLogicHashCore.paddingCharacter);
                    this.FullSql = this.FullSql.Remove(token.StartLocation.Offset, length).Insert(token.StartLocation.Offset, replacement);
                    if (!this.AliasTokens.Contains(token.Text))
                    {
                        this.AliasTokens.Add(token.Text);
                    }
                }
            }
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlTableVariableRefExpression codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlTargetTableExpression codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlTopSpecification codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlTriggerDefinition codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlUdtInstanceDataMemberExpression codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlUdtStaticDataMemberExpression codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlUnaryScalarExpression codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlUnpivotClause codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlUnqualifiedJoinTableExpression codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlUpdateMergeAction codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlUserDefinedScalarFunctionCallExpression codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlVariableColumnAssignment codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlViewDefinition codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlXmlNamespacesDeclaration codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlAlterLoginStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlAlterTriggerStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlBackupCertificateStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlBackupLogStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlBackupServiceMasterKeyStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlBreakStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlCompoundStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlCreateFunctionStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlCreateLoginFromAsymKeyStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlCreateLoginFromWindowsStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlCreateProcedureStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlCreateSchemaStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlCreateTableStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlCreateUserDefinedDataTypeStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlCreateUserDefinedTypeStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlCreateUserFromCertificateStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlCreateUserFromLoginStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlCreateUserStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlCreateViewStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlDBCCStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlDenyStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlDropDatabaseStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlDropFunctionStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlDropProcedureStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlDropSchemaStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlDropSequenceStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlDropTableStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlDropTypeStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlDropViewStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlExecuteStringStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlIfElseStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlInsertStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlRestoreInformationStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlRestoreMasterKeyStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlRestoreTableStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlRevokeStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlSetAssignmentStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlTryCatchStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlUseStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlWhileStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlVariableDeclareStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlUpdateStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlSetStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlSelectStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlReturnStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlRestoreServiceMasterKeyStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlRestoreLogStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlRestoreDatabaseStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlMergeStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlInlineTableVariableDeclareStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlGrantStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlExecuteModuleStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlDropUserStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlDropTriggerStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlDropSynonymStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlDropSecurityPolicyStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlDropRuleStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlDropLoginStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlDropDefaultStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlDropAggregateStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlDeleteStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlCursorDeclareStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlCreateUserWithoutLoginStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlCreateUserFromExternalProviderStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlCreateUserWithImplicitAuthenticationStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlCreateUserFromAsymKeyStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlCreateUserDefinedTableTypeStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlCreateTriggerStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlCreateSynonymStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlCreateRoleStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlCreateLoginWithPasswordStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlCreateLoginFromCertificateStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlCreateIndexStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlContinueStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlCommentStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlBackupTableStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlBackupMasterKeyStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlBackupDatabaseStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlAlterViewStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlAlterProcedureStatement statement)
        {
            this.IterateChildren(statement);
        }

        public void Visit(
            SqlAlterFunctionStatement statement)
        {
            this.IterateChildren(statement);
        }

        /// <summary>
        /// The clause is recorded before its children are visited, so an enclosing clause enters
        /// the list ahead of any clause nested in it, and the literals inside it are replaced
        /// before either task reads the span.
        /// </summary>
        public void Visit(
            SqlWhereClause codeObject)
        {
            this.WhereClauses.Add(codeObject);
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlVariableDeclaration codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlValuesInsertMergeActionSource codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlUpdateSpecification codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlUpdateBooleanExpression codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlUnpivotTableExpression codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlUniqueConstraint codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlUdtStaticMethodExpression codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlUdtInstanceMethodExpression codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlTriggerEvent codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlTriggerAction codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlTemporalPeriodDefinition codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlTableUdtInstanceMethodExpression codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlTableValuedFunctionRefExpression codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlTableHint codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlTableDefinition codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlTableConstructorExpression codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlStatisticsOnlyIndexOption codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlStatisticsIncrementalIndexOption codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlSortedDataReorgIndexOption codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlSimpleWhenClause codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlSimpleOrderByClause codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlSimpleCaseExpression codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlSelectVariableAssignmentExpression codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlSelectSpecificationInsertSource codeObject)
        {
            this.IterateChildren(codeObject);
        }

        /// <summary>
        /// Column aliases get the same treatment as table aliases: in 'SELECT Total AS t' the 't'
        /// becomes padding and joins AliasTokens, so any 't.' qualifier preceded by a blank, comma
        /// or '(' is stripped by the alias pattern as well.
        /// </summary>
        public void Visit(
            SqlSelectScalarExpression codeObject)
        {
            if (codeObject.Alias != null)
            {
                foreach (Token token in codeObject.Alias.Tokens)
                {
                    int length = token.EndLocation.Offset - token.StartLocation.Offset;
                    string replacement = string.Empty.PadRight(length, SQLStatementLogicHashCore.paddingCharacter);
                    this.FullSql = this.FullSql.Remove(token.StartLocation.Offset, length).Insert(token.StartLocation.Offset, replacement);
                    if (!this.AliasTokens.Contains(token.Text))
                    {
                        this.AliasTokens.Add(token.Text);
                    }
                }
            }
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlSelectClause codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlSearchedCaseExpression codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlScalarVariableRefExpression codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlScalarSubQueryExpression codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlScalarRefExpression codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlScalarClrFunctionDefinition codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlRollupGroupByItem codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlQuerySpecification codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlProcedureDefinition codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlPrimaryKeyConstraint codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlPivotClause codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlPadIndexOption codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlOutputClause codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlOrderByClause codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlMaxDurationIndexOption codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlBucketCountIndexOption codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlOnlineIndexOption codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlObjectIdentifier codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlScalarExpression codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlNotBooleanExpression codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlMultistatementFunctionBodyDefinition codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlModuleSchemaBindingOption codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlModuleRecompileOption codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlModuleNativeCompilationOption codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlModuleEncryptionOption codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlInsertSource codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlMergeActionClause codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlLoginPassword codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlLikeBooleanExpression codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlIsNullBooleanExpression codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlInsertSpecification codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlInlineTableVariableDeclaration codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlInlineFunctionBodyDefinition codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlIndexOption codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlIndexedColumn codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlInBooleanExpressionCollectionValue codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlIgnoreDupKeyIndexOption codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlIdentifier codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlGroupingSetItemsCollection codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlGroupByClause codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlGrandTotalGroupByItem codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlFunctionDefinition codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlFullTextBooleanExpression codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlForXmlRawClause codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlForXmlExplicitClause codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlForXmlClause codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlForeignKeyConstraint codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlFilterClause codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlExistsBooleanExpression codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlExecuteArgument codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlDmlTriggerDefinition codeObject)
        {
            this.IterateChildren(codeObject);
        }

        /// <summary>
        /// A derived table's alias, such as 'd' after a parenthesized subquery, is blanked and
        /// recorded like a table alias. This overload reads Alias directly, so it expects the node
        /// to carry one.
        /// </summary>
        public void Visit(
            SqlDerivedTableExpression codeObject)
        {
            foreach (Token token in codeObject.Alias.Tokens)
            {
                int length = token.EndLocation.Offset - token.StartLocation.Offset;
                string replacement = string.Empty.PadRight(length, SQLStatementLogicHashCore.paddingCharacter);
                this.FullSql = this.FullSql.Remove(token.StartLocation.Offset, length).Insert(token.StartLocation.Offset, replacement);
                if (!this.AliasTokens.Contains(token.Text))
                {
                    this.AliasTokens.Add(token.Text);
                }
            }
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlDeleteMergeAction codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlDefaultValuesInsertMergeActionSource codeObject)
        {
            this.IterateChildren(codeObject);
        }

        /// <summary>
        /// Within a data type, tokens with the TokenIntegerType id are overwritten with '?' plus
        /// padding: 'varchar(50)' becomes 'varchar(?' plus one padding character and ')', so type
        /// sizes no longer affect the hash. ToList takes the matching tokens before the loop
        /// rewrites FullSql.
        /// </summary>
        public void Visit(
            SqlDataTypeSpecification codeObject)
        {
            foreach (Token token in codeObject.Tokens.Where<Token>((Token x) => x.Id == SQLStatementLogicHashCore.TokenIntegerType).ToList<Token>())
            {
                int length = token.EndLocation.Offset - token.StartLocation.Offset;
                string replacement = "?".PadRight(length, SQLStatementLogicHashCore.paddingCharacter);
                this.FullSql = this.FullSql.Remove(token.StartLocation.Offset, length).Insert(token.StartLocation.Offset, replacement);
            }
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlDataCompressionIndexOption codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlCursorVariableAssignment codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlCubeGroupByItem codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlConvertExpression codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlConditionClause codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlCompressionPartitionRange codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlCommonTableExpression codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlColumnIdentity codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlDefaultConstraint codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlCollation codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlClrMethodSpecifier codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlClrClassSpecifier codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlCheckConstraint codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlCastExpression codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlBooleanFilterExpression codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlBinaryScalarExpression codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlBinaryFilterExpression codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlBetweenBooleanExpression codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlAtTimeZoneExpression codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlAllowRowLocksIndexOption codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlAllAnyComparisonBooleanExpression codeObject)
        {
            this.IterateChildren(codeObject);
        }

        public void Visit(
            SqlAggregateFunctionCallExpression codeObject)
        {
            this.IterateChildren(codeObject);
        }

        /// <summary>
        /// Clears and drops both collections once, and disposedValue makes later calls do nothing.
        /// The fields are null afterward, so this instance cannot hash again: CalculateHash stops
        /// at its first Clear unless the input starts with FETCH API_CURSOR.
        /// </summary>
        protected virtual void Dispose(
            bool disposing)
        {
            if (!this.disposedValue)
            {
                if (disposing)
                {
                    if (this.WhereClauses != null)
                    {
                        this.WhereClauses.Clear();
                        this.WhereClauses = null;
                    }
                    if (this.AliasTokens != null)
                    {
                        this.AliasTokens.Clear();
                        this.AliasTokens = null;
                    }
                }
                this.disposedValue = true;
            }
        }

        /// <summary>
        /// Runs the cleanup with disposing set to true; the class declares no finalizer, so this
        /// call is the only path into Dispose(bool).
        /// </summary>
        public void Dispose()
        {
            this.Dispose(true);
        }
    }
}
