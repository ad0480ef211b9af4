// Part of the SqlParser stand-in (see Parser.cs): the code objects and visitor interfaces that the
// fingerprint code uses. Only the nodes the code rewrites or records are created; Accept walks the rest.
using System.Collections.Generic;
using Microsoft.SqlServer.Management.SqlParser.Parser;

namespace Microsoft.SqlServer.Management.SqlParser.SqlCodeDom
{
    public interface ISqlStatementVisitor
    {
        void Visit(SqlStatement statement);
    }

    public interface ISqlCodeObjectVisitor : ISqlStatementVisitor
    {
        void Visit(SqlBatch codeObject);
        void Visit(SqlLiteralExpression codeObject);
        void Visit(SqlTableRefExpression codeObject);
        void Visit(SqlSelectScalarExpression codeObject);
        void Visit(SqlDerivedTableExpression codeObject);
        void Visit(SqlDataTypeSpecification codeObject);
        void Visit(SqlWhereClause codeObject);
    }

    public abstract class SqlCodeObject
    {
        internal readonly List<SqlCodeObject> children = new List<SqlCodeObject>();

        public IEnumerable<SqlCodeObject> Children { get { return children; } }

        /// <summary>Start of the node, as a character offset into the text given to Parser.Parse.</summary>
        public Location StartLocation { get; internal set; }

        /// <summary>Length of the node's text in characters.</summary>
        public int Length { get; internal set; }

        public IEnumerable<Token> Tokens { get; internal set; }

        /// <summary>
        /// Parser fills a SqlScript's batches but never its children, so Accept on a script visits
        /// nothing here; in the real library a script's Children lists its batches.
        /// </summary>
        public virtual void Accept(ISqlCodeObjectVisitor visitor)
        {
            foreach (var child in children)
            {
                child.Accept(visitor);
            }
        }
    }

    public class SqlScript : SqlCodeObject
    {
        internal readonly List<SqlBatch> batches = new List<SqlBatch>();

        public IEnumerable<SqlBatch> Batches { get { return batches; } }
    }

    public class SqlIdentifier : SqlCodeObject { }

    public class SqlBatch : SqlCodeObject
    {
        public override void Accept(ISqlCodeObjectVisitor visitor) { visitor.Visit(this); }
    }

    public class SqlStatement : SqlCodeObject
    {
        public override void Accept(ISqlCodeObjectVisitor visitor) { visitor.Visit(this); }
    }

    public class SqlLiteralExpression : SqlCodeObject
    {
        public override void Accept(ISqlCodeObjectVisitor visitor) { visitor.Visit(this); }
    }

    public class SqlTableRefExpression : SqlCodeObject
    {
        public SqlIdentifier Alias { get; internal set; }

        public override void Accept(ISqlCodeObjectVisitor visitor) { visitor.Visit(this); }
    }

    public class SqlSelectScalarExpression : SqlCodeObject
    {
        public SqlIdentifier Alias { get; internal set; }

        public override void Accept(ISqlCodeObjectVisitor visitor) { visitor.Visit(this); }
    }

    public class SqlDerivedTableExpression : SqlCodeObject
    {
        public SqlIdentifier Alias { get; internal set; }

        public override void Accept(ISqlCodeObjectVisitor visitor) { visitor.Visit(this); }
    }

    public class SqlDataTypeSpecification : SqlCodeObject
    {
        public override void Accept(ISqlCodeObjectVisitor visitor) { visitor.Visit(this); }
    }

    public class SqlWhereClause : SqlCodeObject
    {
        public override void Accept(ISqlCodeObjectVisitor visitor) { visitor.Visit(this); }
    }
}
