// Part of the SQL Server stand-in: turns the T-SQL forms that the suite's SQL uses into SQLite's:
// [dbo].[X] and dbo.X, N'...', WITH (NOLOCK), SELECT [DISTINCT] TOP n, GETDATE()/GETUTCDATE(), ISNULL, LEN,
// CONVERT(type, x) and TRY_CONVERT, DATALENGTH, + beside a string literal (to ||), column.ToString() of a geography (Geography.cs), SCOPE_IDENTITY()/@@IDENTITY, sys.tables/sys.columns, nvarchar(max)/varbinary(max) (to SQLite's
// type name "nvarchar max", still read back as max), and (in Engine)
// IF <condition> BEGIN ... END ELSE BEGIN ... END, USE and SET options. Everything else goes to SQLite as written.
using System.Collections.Generic;
using System.Text;
using System.Text.RegularExpressions;

namespace SqlServerStandIn
{
    public static class Translator
    {
        public static readonly Regex IfElse = new Regex(@"^\s*IF\s+(?<cond>.*?)\s+BEGIN\b(?<then>.*?)\bEND\s+ELSE\s+BEGIN\b(?<else>.*)\bEND\s*$",
            RegexOptions.IgnoreCase | RegexOptions.Singleline);

        private static readonly (Regex, string)[] s_Code =
        {
            (new Regex(@"\[?\bdbo\]?\.", RegexOptions.IgnoreCase), ""),
            (new Regex(@"\bWITH\s*\(\s*NOLOCK\s*\)", RegexOptions.IgnoreCase), ""),
            (new Regex(@"(?<=\b(n?varchar|varbinary)\s*)\(\s*max\s*\)", RegexOptions.IgnoreCase), " max"),
            (new Regex(@"\bGETDATE\s*\(\s*\)", RegexOptions.IgnoreCase), "datetime('now','localtime')"),
            (new Regex(@"\bGETUTCDATE\s*\(\s*\)", RegexOptions.IgnoreCase), "datetime('now')"),
            (new Regex(@"\bISNULL\s*\(", RegexOptions.IgnoreCase), "IFNULL("),
            (new Regex(@"\bLEN\s*\(", RegexOptions.IgnoreCase), "LENGTH("),
            (new Regex(@"\bDATALENGTH\s*\(", RegexOptions.IgnoreCase), "LENGTH("),
            (new Regex(@"\b(\w+)\.ToString\s*\(\s*\)", RegexOptions.IgnoreCase), "GeographyToString($1)"),
            (new Regex(@"\bSCOPE_IDENTITY\s*\(\s*\)|@@IDENTITY\b", RegexOptions.IgnoreCase), "last_insert_rowid()"),
            (new Regex(@"\bsys\.tables\b", RegexOptions.IgnoreCase), "(SELECT name, name AS object_id FROM sqlite_master WHERE type = 'table')"),
            (new Regex(@"\bsys\.columns\b", RegexOptions.IgnoreCase), "(SELECT m.name AS object_id, p.name AS name FROM sqlite_master m JOIN pragma_table_info(m.name) p WHERE m.type = 'table')"),
        };

        private static readonly Regex s_Top = new Regex(@"^(\s*SELECT\s+(DISTINCT\s+)?)TOP\s*\(?\s*(\d+)\s*\)?", RegexOptions.IgnoreCase);
        private static readonly Regex s_Convert = new Regex(@"\b(?:TRY_)?CONVERT\s*\(\s*(\w+)(\s*\([^)]*\))?\s*,", RegexOptions.IgnoreCase);

        public static string Translate(string statement)
        {
            var text = new StringBuilder();
            foreach (var (code, literal) in Pieces(statement))
            {
                string s = code;
                foreach (var (pattern, replacement) in s_Code)
                    s = pattern.Replace(s, replacement);
                if (literal.StartsWith("'") && Regex.IsMatch(s, @"(^|\W)N$"))
                    s = s.Substring(0, s.Length - 1);
                // + beside a string literal joins strings
                if (text.Length > 0 && text[text.Length - 1] == '\'')
                    s = Regex.Replace(s, @"^\s*\+", " ||");
                if (literal.StartsWith("'"))
                    s = Regex.Replace(s, @"\+\s*$", "|| ");
                text.Append(s).Append(literal);
            }
            string sql = text.ToString();
            Match top = s_Top.Match(sql);
            if (top.Success)
                sql = top.Groups[1].Value + sql.Substring(top.Length) + " LIMIT " + top.Groups[3].Value;
            for (Match m = s_Convert.Match(sql); m.Success; m = s_Convert.Match(sql))
            {
                int end = m.Index + m.Length, depth = 0;
                while (end < sql.Length && (depth > 0 || sql[end] != ')'))
                {
                    if (sql[end] == '(') depth++;
                    if (sql[end] == ')') depth--;
                    end++;
                }
                string type = m.Groups[1].Value.ToLowerInvariant();
                string affinity = type.Contains("int") || type == "bit" ? "INTEGER" : type == "float" || type == "real" ? "REAL" : type == "decimal" || type == "numeric" ? "NUMERIC" : "TEXT";
                sql = sql.Substring(0, m.Index) + "CAST(" + sql.Substring(m.Index + m.Length, end - m.Index - m.Length) + " AS " + affinity + ")" + sql.Substring(end + 1);
            }
            return sql;
        }

        // SqlClient adds these options to a command's text without a ';' (CommandBehavior.KeyInfo / SchemaOnly).
        private static readonly Regex s_SetOption = new Regex(@"\bSET\s+(FMTONLY|NO_BROWSETABLE)\b", RegexOptions.IgnoreCase);

        /// <summary>The statements of a batch: split at ';' outside quotes (and before SqlClient's SET options), blank ones dropped.</summary>
        public static IEnumerable<string> SplitStatements(string batch)
        {
            var current = new StringBuilder();
            foreach (var (code, literal) in Pieces(batch))
            {
                string[] parts = s_SetOption.Replace(code, ";$0").Split(';');
                for (int i = 0; i < parts.Length; i++)
                {
                    if (i > 0)
                    {
                        if (current.ToString().Trim().Length > 0) yield return current.ToString();
                        current.Clear();
                    }
                    current.Append(parts[i]);
                }
                current.Append(literal);
            }
            if (current.ToString().Trim().Length > 0) yield return current.ToString();
        }

        /// <summary>The text cut into (code, quoted literal that follows it) pairs; comments are dropped from the code.</summary>
        private static IEnumerable<(string, string)> Pieces(string text)
        {
            int i = 0;
            var code = new StringBuilder();
            while (i < text.Length)
            {
                char c = text[i];
                if (c == '\'' || c == '"')
                {
                    int end = i + 1;
                    while (end < text.Length && (text[end] != c || (end + 1 < text.Length && text[end + 1] == c && ++end > 0)))
                        end++;
                    yield return (code.ToString(), text.Substring(i, System.Math.Min(end + 1, text.Length) - i));
                    code.Clear();
                    i = end + 1;
                }
                else if (c == '-' && i + 1 < text.Length && text[i + 1] == '-')
                {
                    while (i < text.Length && text[i] != '\n') i++;
                }
                else if (c == '/' && i + 1 < text.Length && text[i + 1] == '*')
                {
                    int end = text.IndexOf("*/", i + 2);
                    i = end < 0 ? text.Length : end + 2;
                }
                else
                {
                    code.Append(c);
                    i++;
                }
            }
            yield return (code.ToString(), "");
        }
    }
}
