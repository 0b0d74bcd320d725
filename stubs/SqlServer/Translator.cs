// Part of the SQL Server stand-in (Program.cs): the least translation of the suite's T-SQL into
// MariaDB's SQL. Bracketed and double-quoted names become backquoted, schemas (dbo., kd.) are
// dropped from table names, CONVERT/CAST take MariaDB's types, SELECT TOP n becomes LIMIT n, and a
// batch with DECLARE/IF/BEGIN runs as one MariaDB block. sys.databases is the stand-in's own table,
// ALTER DATABASE … SET ENABLE_BROKER and BACKUP DATABASE are steps the stand-in carries out itself.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace SqlServerStandIn
{
    internal enum StepKind { Sql, Broker, Backup }

    internal sealed class Step
    {
        public StepKind Kind;
        public string Sql;
        public bool UsesSysDatabases;
        public Token Database, File;
        public bool Enable;
    }

    internal enum TokenKind { Space, Word, Name, Text, Number, Variable, Symbol }

    internal sealed class Token
    {
        public TokenKind Kind;
        public string Text;
        public Token(TokenKind kind, string text) { Kind = kind; Text = text; }
        public bool Is(string word) => Kind == TokenKind.Word && string.Equals(Text, word, StringComparison.OrdinalIgnoreCase);
        public override string ToString() => Kind == TokenKind.Name ? "`" + Text.Replace("`", "``") + "`" : Text;
    }

    internal static class Translator
    {
        public const string OwnDatabase = "sqlserver_standin";
        private static readonly string[] StatementWords = { "SET", "SELECT", "UPDATE", "INSERT", "DELETE", "BEGIN", "RETURN", "PRINT", "EXEC", "EXECUTE", "DECLARE", "IF" };
        private static readonly string[] TableWords = { "FROM", "JOIN", "UPDATE", "INTO", "TABLE" };

        public static List<Token> Tokenize(string sql)
        {
            var tokens = new List<Token>();
            // An unclosed string, bracketed name or block comment runs to the end of the text
            // here, where SQL Server reports a syntax error instead.
            for (var i = 0; i < sql.Length;)
            {
                var start = i;
                var c = sql[i];
                TokenKind kind;
                if (char.IsWhiteSpace(c)) { while (i < sql.Length && char.IsWhiteSpace(sql[i])) i++; kind = TokenKind.Space; }
                else if (c == '-' && At(sql, i + 1) == '-') { while (i < sql.Length && sql[i] != '\n') i++; kind = TokenKind.Space; }
                else if (c == '/' && At(sql, i + 1) == '*') { i = sql.IndexOf("*/", i + 2, StringComparison.Ordinal); i = i < 0 ? sql.Length : i + 2; kind = TokenKind.Space; }
                else if (c == '\'' || ((c == 'N' || c == 'n') && At(sql, i + 1) == '\''))
                {
                    i = sql.IndexOf('\'', i) + 1;
                    while (i < sql.Length && (sql[i] != '\'' || At(sql, i + 1) == '\'')) i += sql[i] == '\'' ? 2 : 1;
                    i++;
                    kind = TokenKind.Text;
                }
                else if (c == '[' || c == '"')
                {
                    var close = c == '[' ? ']' : '"';
                    var name = new StringBuilder();
                    for (i++; i < sql.Length && (sql[i] != close || At(sql, i + 1) == close); i++)
                    {
                        name.Append(sql[i]);
                        if (sql[i] == close) i++;
                    }
                    i++;
                    tokens.Add(new Token(TokenKind.Name, name.ToString()));
                    continue;
                }
                else if (c == '@' || char.IsLetter(c) || c == '_' || c == '#')
                {
                    i++;
                    while (i < sql.Length && (char.IsLetterOrDigit(sql[i]) || "_@#$".IndexOf(sql[i]) >= 0)) i++;
                    kind = c == '@' ? TokenKind.Variable : TokenKind.Word;
                }
                else if (char.IsDigit(c)) { while (i < sql.Length && (char.IsLetterOrDigit(sql[i]) || sql[i] == '.')) i++; kind = TokenKind.Number; }
                else { i++; kind = TokenKind.Symbol; }
                tokens.Add(new Token(kind, sql.Substring(start, Math.Min(i, sql.Length) - start)));
            }
            return tokens;
        }

        private static char At(string s, int i) => i < s.Length ? s[i] : '\0';

        public static List<Step> Translate(string sql)
        {
            var tokens = Tokenize(sql);
            var steps = new List<Step>();
            var statements = SplitOn(tokens, ";");
            if (statements.Select(s => Significant(s).FirstOrDefault()).Any(t => t != null && (t.Is("DECLARE") || t.Is("IF") || t.Is("WHILE"))))
            {
                var declarations = new StringBuilder();
                var body = new StringBuilder();
                var locals = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
                var reader = new StatementReader(Significant(tokens).ToList());
                while (reader.More) Statement(reader, declarations, body, locals);
                steps.Add(new Step { Kind = StepKind.Sql, Sql = "BEGIN NOT ATOMIC " + declarations + body + "END", UsesSysDatabases = UsesSysDatabases(tokens) });
                return steps;
            }
            foreach (var statement in statements)
            {
                var words = Significant(statement).ToList();
                if (words.Count == 0) continue;
                if (words.Count >= 5 && words[0].Is("ALTER") && words[1].Is("DATABASE") && words[3].Is("SET")
                    && (words[4].Is("ENABLE_BROKER") || words[4].Is("DISABLE_BROKER")))
                    steps.Add(new Step { Kind = StepKind.Broker, Database = words[2], Enable = words[4].Is("ENABLE_BROKER") });
                else if (words.Count >= 6 && words[0].Is("BACKUP") && words[1].Is("DATABASE") && words[3].Is("TO") && words[4].Is("DISK") && words[5].Text == "=")
                    steps.Add(new Step { Kind = StepKind.Backup, Database = words[2], File = words[6] });
                else
                    steps.Add(new Step { Kind = StepKind.Sql, Sql = Render(Rewrite(statement, null)), UsesSysDatabases = UsesSysDatabases(statement) });
            }
            return steps;
        }

        private static IEnumerable<Token> Significant(IEnumerable<Token> tokens) => tokens.Where(t => t.Kind != TokenKind.Space);

        private static bool UsesSysDatabases(List<Token> tokens) =>
            Significant(tokens).Any(t => t.Text.Equals("databases", StringComparison.OrdinalIgnoreCase)
                                         || t.Text.Equals("database", StringComparison.OrdinalIgnoreCase));

        private static string Render(IEnumerable<Token> tokens) => string.Concat(tokens.Select(t => t.ToString()));

        /// <summary>Reads the significant tokens of a control-flow batch one statement at a time.</summary>
        private sealed class StatementReader
        {
            private readonly List<Token> _tokens;
            private int _next;
            public StatementReader(List<Token> tokens) { _tokens = tokens; }
            public bool More { get { while (_next < _tokens.Count && _tokens[_next].Text == ";") _next++; return _next < _tokens.Count; } }
            public Token Peek => More ? _tokens[_next] : null;
            public Token Take() => _tokens[_next++];

            /// <summary>Tokens up to a ";" outside parentheses, or up to one of the stop words.</summary>
            public List<Token> Until(params string[] stopWords)
            {
                var taken = new List<Token>();
                var depth = 0;
                var cases = 0;
                while (_next < _tokens.Count)
                {
                    var token = _tokens[_next];
                    if (depth == 0 && (token.Text == ";" || (taken.Count > 0 && cases == 0 && stopWords.Any(token.Is)))) break;
                    if (token.Text == "(") depth++;
                    if (token.Text == ")") depth--;
                    if (token.Is("CASE")) cases++;
                    if (token.Is("END") && cases > 0) cases--;
                    taken.Add(Take());
                }
                return taken;
            }
        }

        private static void Statement(StatementReader reader, StringBuilder declarations, StringBuilder body, HashSet<string> locals)
        {
            var first = reader.Peek;
            if (first.Is("IF"))
            {
                reader.Take();
                body.Append("IF ").Append(Spaced(Rewrite(reader.Until(StatementWords), locals))).Append(" THEN ");
                Statement(reader, declarations, body, locals);
                if (reader.More && reader.Peek.Is("ELSE"))
                {
                    reader.Take();
                    body.Append("ELSE ");
                    Statement(reader, declarations, body, locals);
                }
                body.Append("END IF; ");
            }
            else if (first.Is("BEGIN"))
            {
                reader.Take();
                while (reader.More && !reader.Peek.Is("END")) Statement(reader, declarations, body, locals);
                if (reader.More) reader.Take();
            }
            else if (first.Is("DECLARE"))
            {
                reader.Take();
                var declared = reader.Until(StatementWords.Concat(new[] { "ELSE", "END" }).ToArray());
                foreach (var part in SplitOn(declared, ","))
                {
                    locals.Add(part[0].Text);
                    var equals = part.FindIndex(t => t.Text == "=");
                    var type = equals < 0 ? part.Skip(1).ToList() : part.Skip(1).Take(equals - 1).ToList();
                    if (type.Count > 0 && type[0].Is("AS")) type.RemoveAt(0);
                    declarations.Append("DECLARE ").Append(new Token(TokenKind.Name, part[0].Text)).Append(' ').Append(MapType(type, false)).Append("; ");
                    if (equals >= 0)
                        body.Append("SET ").Append(new Token(TokenKind.Name, part[0].Text)).Append(" = ").Append(Spaced(Rewrite(part.Skip(equals + 1).ToList(), locals))).Append("; ");
                }
            }
            else body.Append(Spaced(Rewrite(reader.Until("ELSE", "END"), locals))).Append("; ");
        }

        private static string Spaced(IEnumerable<Token> tokens) => string.Join(" ", tokens.Select(t => t.ToString()));

        private static List<List<Token>> SplitOn(List<Token> tokens, string separator)
        {
            var parts = new List<List<Token>> { new List<Token>() };
            var depth = 0;
            foreach (var token in tokens)
            {
                if (token.Text == "(") depth++;
                if (token.Text == ")") depth--;
                if (token.Text == separator && depth == 0) parts.Add(new List<Token>());
                else parts[parts.Count - 1].Add(token);
            }
            return parts;
        }

        /// <summary>Rewrites one statement's tokens; locals (in a block) are the declared variables.</summary>
        private static List<Token> Rewrite(List<Token> tokens, HashSet<string> locals)
        {
            var result = new List<Token>();
            var significant = Significant(tokens).ToList();
            string limit = null;
            for (var i = 0; i < tokens.Count; i++)
            {
                var token = tokens[i];
                var next = NextSignificant(tokens, i);
                if (token.Kind == TokenKind.Variable && locals != null && locals.Contains(token.Text))
                    result.Add(new Token(TokenKind.Name, token.Text));
                else if (token.Is("TOP") && significant.Count > 0 && significant[0].Is("SELECT") && limit == null)
                {
                    var count = next;
                    var end = count;
                    if (tokens[count].Text == "(") { count = NextSignificant(tokens, count); end = NextSignificant(tokens, count); }
                    limit = tokens[count].Text;
                    i = end;
                }
                else if ((token.Is("CONVERT") || token.Is("CAST")) && next < tokens.Count && tokens[next].Text == "(")
                {
                    var close = Closing(tokens, next);
                    var args = SplitOn(tokens.Skip(next + 1).Take(close - next - 1).ToList(), ",");
                    List<Token> expression, type;
                    // CONVERT's optional third argument, the style, is never read here, so the
                    // result takes MariaDB's default text form rather than the format SQL Server
                    // picks by style.
                    if (token.Is("CONVERT")) { type = Significant(args[0]).ToList(); expression = args[1]; }
                    else
                    {
                        var inner = args[0];
                        var at = inner.FindLastIndex(t => t.Is("AS"));
                        expression = inner.Take(at).ToList();
                        type = Significant(inner.Skip(at + 1)).ToList();
                    }
                    result.Add(new Token(TokenKind.Word, "CAST("));
                    result.AddRange(Rewrite(expression, locals));
                    result.Add(new Token(TokenKind.Word, " AS " + MapType(type, true) + ")"));
                    i = close;
                }
                else if (TableWords.Any(token.Is) && next < tokens.Count && (tokens[next].Kind == TokenKind.Word || tokens[next].Kind == TokenKind.Name))
                {
                    result.Add(token);
                    var chain = new List<Token> { tokens[next] };
                    var last = next;
                    while (last + 2 < tokens.Count && tokens[last + 1].Text == "." && tokens[last + 2].Kind != TokenKind.Space)
                    {
                        chain.Add(tokens[last + 2]);
                        last += 2;
                    }
                    result.Add(new Token(TokenKind.Space, " "));
                    if (chain.Count == 2 && chain[0].Text.Equals("sys", StringComparison.OrdinalIgnoreCase))
                        result.Add(new Token(TokenKind.Word, OwnDatabase + "." + chain[1]));
                    else if (chain.Count == 2 && chain[0].Text.Equals("information_schema", StringComparison.OrdinalIgnoreCase))
                        result.Add(new Token(TokenKind.Word, chain[0] + "." + chain[1]));
                    else
                        result.Add(chain.Count == 3 ? new Token(TokenKind.Word, chain[0] + "." + chain[2]) : chain[chain.Count - 1]);
                    i = last;
                }
                else result.Add(token);
            }
            if (limit != null) result.Add(new Token(TokenKind.Word, " LIMIT " + limit));
            return result;
        }

        private static int NextSignificant(List<Token> tokens, int i)
        {
            for (i++; i < tokens.Count && tokens[i].Kind == TokenKind.Space; i++) { }
            return i;
        }

        private static int Closing(List<Token> tokens, int open)
        {
            var depth = 0;
            for (var i = open; i < tokens.Count; i++)
            {
                if (tokens[i].Text == "(") depth++;
                if (tokens[i].Text == ")" && --depth == 0) return i;
            }
            throw new NotSupportedException("Incorrect syntax: a parenthesis is not closed.");
        }

        /// <summary>MariaDB's name for a T-SQL type, as a declared type or as CAST's target.</summary>
        private static string MapType(List<Token> type, bool forCast)
        {
            var name = type.Count > 0 ? type[0].Text.ToLowerInvariant() : "";
            var size = Spaced(type.Skip(1));
            var isMax = size.IndexOf("max", StringComparison.OrdinalIgnoreCase) >= 0;
            switch (name)
            {
                // As a CAST target bit becomes UNSIGNED, so CAST(5 AS bit) gives 5 here where SQL
                // Server gives 1; a declared BOOLEAN likewise holds 5 where a SQL Server bit
                // variable holds 1.
                case "bit": return forCast ? "UNSIGNED" : "BOOLEAN";
                // Every integer size casts to SIGNED, a 64-bit integer, so a value out of range
                // for tinyint, smallint or int passes through here where SQL Server raises an
                // overflow error.
                case "tinyint": case "smallint": case "int": case "bigint": return forCast ? "SIGNED" : name.ToUpperInvariant();
                case "uniqueidentifier": return "CHAR(36)";
                case "nvarchar": case "varchar": case "nchar": case "char": case "sysname":
                    // Without a length SQL Server gives a cast 30 characters and a declared
                    // variable 1; here a cast keeps the whole text and a declaration gets
                    // VARCHAR(128).
                    return forCast ? (isMax || size.Length == 0 ? "CHAR" : "CHAR" + size) : isMax ? "LONGTEXT" : "VARCHAR" + (size.Length == 0 ? "(128)" : size);
                // SQL Server's datetime keeps about 1/300 of a second and smalldatetime whole
                // minutes; DATETIME(6) keeps microseconds for all three.
                case "datetime": case "datetime2": case "smalldatetime": return "DATETIME(6)";
                case "date": return "DATE";
                case "time": return "TIME(6)";
                // real is a 4-byte float in SQL Server; here it widens to DOUBLE like float.
                case "float": case "real": return "DOUBLE";
                case "money": return "DECIMAL(19,4)";
                case "decimal": case "numeric": return "DECIMAL" + size;
                default: return Spaced(type);
            }
        }
    }
}
