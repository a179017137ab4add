// Stand-in for SQL Server's T-SQL dialect: turns the T-SQL forms the code sends into PostgreSQL 15
// (functions such as GETDATE, NEWID, LEN and '+' on strings are defined in the database by compat.sql).
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;

namespace SqlServer
{
    public static class TSql
    {
        // Per-connection state SQL Server keeps between batches
        public class Session
        {
            public bool ImplicitTransactions;
            public bool InTransaction;
        }

        enum K { Id, Str, Num, Op, Param }
        class T
        {
            public K Kind; public string Text; public bool Quoted;
            public T(K k, string t) { Kind = k; Text = t; }
            public bool Is(string s) { return (Kind == K.Id && !Quoted || Kind == K.Op) && string.Equals(Text, s, StringComparison.OrdinalIgnoreCase); }
            public override string ToString() { return Text; }
        }

        static List<T> Tokenize(string s)
        {
            var r = new List<T>();
            int i = 0, n = s.Length;
            while (i < n)
            {
                char c = s[i];
                if (char.IsWhiteSpace(c)) { i++; continue; }
                if (c == '-' && i + 1 < n && s[i + 1] == '-') { while (i < n && s[i] != '\n') i++; continue; }
                if (c == '/' && i + 1 < n && s[i + 1] == '*') { int e = s.IndexOf("*/", i + 2); i = e < 0 ? n : e + 2; continue; }
                if (c == '\'' || ((c == 'N' || c == 'n') && i + 1 < n && s[i + 1] == '\''))
                {
                    int j = c == '\'' ? i + 1 : i + 2; var b = new StringBuilder("'");
                    while (j < n) { if (s[j] == '\'') { if (j + 1 < n && s[j + 1] == '\'') { b.Append("''"); j += 2; continue; } break; } b.Append(s[j]); j++; }
                    b.Append('\''); r.Add(new T(K.Str, b.ToString())); i = j + 1; continue;
                }
                if (c == '[' || c == '"')
                {
                    char close = c == '[' ? ']' : '"'; int e = s.IndexOf(close, i + 1); if (e < 0) e = n;
                    r.Add(new T(K.Id, s.Substring(i + 1, e - i - 1)) { Quoted = true }); i = e + 1; continue;
                }
                if (char.IsDigit(c) || (c == '.' && i + 1 < n && char.IsDigit(s[i + 1])))
                {
                    int j = i; while (j < n && (char.IsDigit(s[j]) || s[j] == '.')) j++;
                    if (j < n && (s[j] == 'e' || s[j] == 'E') && j + 1 < n && (char.IsDigit(s[j + 1]) || s[j + 1] == '-' || s[j + 1] == '+')) { j += 2; while (j < n && char.IsDigit(s[j])) j++; }
                    r.Add(new T(K.Num, s.Substring(i, j - i))); i = j; continue;
                }
                if (char.IsLetter(c) || c == '_' || c == '#' || c == '@')
                {
                    int j = i; while (j < n && (char.IsLetterOrDigit(s[j]) || s[j] == '_' || s[j] == '#' || s[j] == '@' || s[j] == '$')) j++;
                    r.Add(new T(K.Id, s.Substring(i, j - i))); i = j; continue;
                }
                if (c == '?') { r.Add(new T(K.Param, "?")); i++; continue; }
                string two = i + 1 < n ? s.Substring(i, 2) : "";
                if (two == "<>" || two == "<=" || two == ">=" || two == "!=" || two == "||" || two == "::" || two == "!<" || two == "!>")
                { r.Add(new T(K.Op, two == "!<" ? ">=" : two == "!>" ? "<=" : two)); i += 2; continue; }
                r.Add(new T(K.Op, c.ToString())); i++;
            }
            return r;
        }

        static readonly HashSet<string> Keywords = new HashSet<string>(StringComparer.OrdinalIgnoreCase) {
            "select","from","where","and","or","not","null","case","when","then","else","end","as","on","join","inner","left","right","outer","full","cross",
            "group","by","order","having","union","all","distinct","into","values","insert","update","delete","set","in","exists","between","like","is","top","asc","desc" };

        static readonly Dictionary<string, string> Types = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase) {
            {"nvarchar","varchar"},{"nchar","char"},{"ntext","text"},{"money","numeric(19,4)"},{"smallmoney","numeric(10,4)"},
            {"datetime","timestamp"},{"smalldatetime","timestamp"},{"datetime2","timestamp"},{"bit","smallint"},{"tinyint","smallint"},
            {"uniqueidentifier","uuid"},{"float","float8"},{"image","bytea"},{"varbinary","bytea"} };

        static string TempName(string name) { return "\"" + name.ToLowerInvariant() + "\""; }

        static string IdText(T t)
        {
            if (t.Text.StartsWith("#")) return TempName(t.Text);
            if (!t.Quoted) return t.Text;
            if (Regex.IsMatch(t.Text, "^[A-Za-z_][A-Za-z0-9_]*$")) return t.Text;
            return "\"" + t.Text.ToLowerInvariant().Replace("\"", "\"\"") + "\"";
        }

        // Turns one command text (a T-SQL batch) into the PostgreSQL statements to run, in order.
        public static List<string> Translate(string text, Session ses)
        {
            var toks = Tokenize(text ?? "");
            int pn = 0;
            foreach (var t in toks) if (t.Kind == K.Param) { pn++; t.Kind = K.Id; t.Text = "@p" + pn; }
            var output = new List<string>();
            string reseed = null;
            int i = 0;
            Func<int, T> at = k => k < toks.Count ? toks[k] : new T(K.Op, "");
            while (i < toks.Count)
            {
                T a = toks[i];
                if (a.Is(";")) { i++; continue; }
                if (a.Is("set"))
                {
                    T b = at(i + 1);
                    if (b.Is("dateformat")) { string f = at(i + 2).Text.ToUpperInvariant(); output.Add("SET DateStyle = 'ISO, " + (f.StartsWith("M") ? "MDY" : f.StartsWith("Y") ? "YMD" : "DMY") + "'"); i += 3; continue; }
                    if (b.Is("transaction")) { i += 4; i += (at(i).Is("read") || at(i).Is("repeatable")) ? 2 : 1; continue; }
                    if (b.Is("identity_insert")) { if (at(i + 3).Is("on")) reseed = IdText(at(i + 2)); i += 4; continue; }
                    if (b.Is("implicit_transactions")) { ses.ImplicitTransactions = at(i + 2).Is("on"); i += 3; continue; }
                    if (b.Is("nocount") || b.Is("ansi_nulls") || b.Is("ansi_warnings") || b.Is("quoted_identifier") || b.Is("arithabort") || b.Is("language") || b.Is("concat_null_yields_null") || b.Is("xact_abort"))
                    { i += 3; continue; }
                }
                if (a.Is("if") && at(i + 1).Text.Equals("@@TRANCOUNT", StringComparison.OrdinalIgnoreCase))
                {
                    int j = i + 2; while (j < toks.Count && !toks[j].Is("commit") && !toks[j].Is("rollback")) j++;
                    bool commit = at(j).Is("commit"); j++;
                    if (at(j).Is("tran") || at(j).Is("transaction")) j++;
                    if (ses.InTransaction) { output.Add(commit ? "COMMIT" : "ROLLBACK"); ses.InTransaction = false; }
                    i = j; continue;
                }
                if (a.Is("commit") || a.Is("rollback"))
                {
                    int j = i + 1; if (at(j).Is("tran") || at(j).Is("transaction") || at(j).Is("work")) j++;
                    if (ses.InTransaction) { output.Add(a.Is("commit") ? "COMMIT" : "ROLLBACK"); ses.InTransaction = false; }
                    i = j; continue;
                }
                if (a.Is("begin") && (at(i + 1).Is("tran") || at(i + 1).Is("transaction")))
                {
                    if (!ses.InTransaction) { output.Add("BEGIN"); ses.InTransaction = true; }
                    i += 2; continue;
                }
                if (a.Is("if") && at(i + 1).Is("exists") && at(i + 2).Is("("))
                {
                    int j = Close(toks, i + 2) + 1;
                    if (at(j).Is("drop") && at(j + 1).Is("table"))
                    {
                        output.Add("DROP TABLE IF EXISTS " + IdText(at(j + 2)));
                        i = j + 3; continue;
                    }
                }
                int end = i; int depth = 0;
                while (end < toks.Count) { if (toks[end].Is("(")) depth++; else if (toks[end].Is(")")) depth--; else if (depth == 0 && toks[end].Is(";")) break; end++; }
                var st = toks.GetRange(i, end - i);
                i = end;
                if (ses.ImplicitTransactions && !ses.InTransaction) { output.Add("BEGIN"); ses.InTransaction = true; }
                Statement(st, output);
                if (reseed != null && st.Count > 0 && st[0].Is("insert")) output.Add("CALL compat_reseed('" + reseed.Replace("'", "''") + "')");
            }
            return output;
        }

        static int Close(List<T> t, int open)
        {
            int d = 0;
            for (int k = open; k < t.Count; k++) { if (t[k].Is("(")) d++; else if (t[k].Is(")")) { d--; if (d == 0) return k; } }
            return t.Count - 1;
        }

        static void Statement(List<T> st, List<string> output)
        {
            string after = null;
            if (st.Count == 0) return;
            if (st[0].Is("delete") && st.Count > 1 && !st[1].Is("from")) st.Insert(1, new T(K.Id, "FROM"));
            if (st[0].Is("insert") && st.Count > 1 && !st[1].Is("into")) st.Insert(1, new T(K.Id, "INTO"));
            if (st[0].Is("truncate")) st.Add(new T(K.Id, "RESTART IDENTITY"));
            // UPDATE t SET t.col = ... : PostgreSQL takes the bare column name
            if (st[0].Is("update") && st.Count > 2)
            {
                string target = st[1].Text;
                for (int k = 2; k + 2 < st.Count; k++)
                    if (st[k].Kind == K.Id && string.Equals(st[k].Text, target, StringComparison.OrdinalIgnoreCase) && st[k + 1].Is(".") && (st[k - 1].Is("set") || st[k - 1].Is(",")) && k + 3 < st.Count && st[k + 3].Is("="))
                    { st.RemoveRange(k, 2); }
            }
            // SELECT ... INTO t FROM ... -> CREATE [TEMP] TABLE t AS SELECT ... FROM ...
            if (st[0].Is("select"))
            {
                int d = 0;
                for (int k = 1; k < st.Count; k++)
                {
                    if (st[k].Is("(")) d++; else if (st[k].Is(")")) d--;
                    else if (d == 0 && (st[k].Is("from") || st[k].Is("union"))) break;
                    else if (d == 0 && st[k].Is("into"))
                    {
                        T target = st[k + 1];
                        string name = IdText(target);
                        st.RemoveRange(k, 2);
                        st.Insert(0, new T(K.Id, (target.Text.StartsWith("#") ? "CREATE TEMP TABLE " : "CREATE TABLE ") + name + " AS"));
                        after = "CALL compat_ci('" + name.Replace("'", "''") + "')";
                        break;
                    }
                }
            }
            // '' AS nX unioned with an int column: SQL Server converts it to 0 (n = integer, as the schema names it)
            if (st.Any(x => x.Is("union")))
                for (int k = 0; k + 2 < st.Count; k++)
                    if (st[k].Kind == K.Str && st[k].Text == "''" && st[k + 1].Is("as") && Regex.IsMatch(st[k + 2].Text, "^n[A-Z]") && (st[k - 1].Is(",") || st[k - 1].Is("select")))
                        st[k] = new T(K.Num, "0");
            Rewrite(st, 0, st.Count);
            output.Add(string.Join(" ", st.Select(Out)));
            if (after != null) output.Add(after);
        }

        static string Out(T t)
        {
            if (t.Kind == K.Id) return IdText(t);
            return t.Text;
        }

        // Rewrites tokens in [from, to): functions, types, TOP, alias = expr. Returns the new end.
        static int Rewrite(List<T> st, int from, int to)
        {
            for (int k = from; k < to; k++)
            {
                T t = st[k];
                if (t.Kind != K.Id || t.Quoted) continue;
                if (t.Is("isnull") && k + 1 < to && st[k + 1].Is("(")) t.Text = "COALESCE";
                else if (t.Text.Equals("@@identity", StringComparison.OrdinalIgnoreCase)) t.Text = "compat_identity()";
                else if (t.Is("convert") && k + 1 < to && st[k + 1].Is("("))
                {
                    int close = Close(st, k + 1);
                    int comma = -1, comma2 = -1, d = 0;
                    for (int m = k + 2; m < close; m++) { if (st[m].Is("(")) d++; else if (st[m].Is(")")) d--; else if (d == 0 && st[m].Is(",")) { if (comma < 0) comma = m; else if (comma2 < 0) comma2 = m; } }
                    if (comma < 0) continue;
                    var type = st.GetRange(k + 2, comma - k - 2);
                    int exprEnd = comma2 < 0 ? close : comma2;
                    var expr = st.GetRange(comma + 1, exprEnd - comma - 1);
                    var repl = new List<T> { new T(K.Id, "CAST"), new T(K.Op, "(") };
                    repl.AddRange(expr); repl.Add(new T(K.Id, "AS")); repl.AddRange(MapType(type)); repl.Add(new T(K.Op, ")"));
                    st.RemoveRange(k, close - k + 1); st.InsertRange(k, repl);
                    to += repl.Count - (close - k + 1);
                    k += 1; // rewrite inside the expression too
                }
                else if (t.Is("cast") && k + 1 < to && st[k + 1].Is("("))
                {
                    int close = Close(st, k + 1), d = 0, asAt = -1;
                    for (int m = k + 2; m < close; m++) { if (st[m].Is("(")) d++; else if (st[m].Is(")")) d--; else if (d == 0 && st[m].Is("as")) asAt = m; }
                    if (asAt < 0) continue;
                    var type = st.GetRange(asAt + 1, close - asAt - 1);
                    var mapped = MapType(type);
                    st.RemoveRange(asAt + 1, close - asAt - 1); st.InsertRange(asAt + 1, mapped);
                    to += mapped.Count - type.Count;
                }
                else if (t.Is("select"))
                {
                    int k2 = k + 1;
                    if (k2 < to && (st[k2].Is("distinct") || st[k2].Is("all"))) k2++;
                    // end of this SELECT's scope: the ')' that closes its level, or the statement's end
                    int scopeEnd = to, d = 0;
                    for (int m = k + 1; m < to; m++) { if (st[m].Is("(")) d++; else if (st[m].Is(")")) { if (d == 0) { scopeEnd = m; break; } d--; } }
                    if (k2 < to && st[k2].Is("top"))
                    {
                        var n = new List<T>();
                        int len;
                        if (st[k2 + 1].Is("(")) { int c = Close(st, k2 + 1); n = st.GetRange(k2 + 2, c - k2 - 2); len = c - k2 + 1; }
                        else { n.Add(st[k2 + 1]); len = 2; }
                        if (k2 + len < to && st[k2 + len].Is("percent")) len++;
                        st.RemoveRange(k2, len); to -= len; scopeEnd -= len;
                        var lim = new List<T> { new T(K.Id, "LIMIT") }; lim.AddRange(n);
                        st.InsertRange(scopeEnd, lim); to += lim.Count;
                    }
                    // alias = expr items of the select list
                    d = 0; int itemStart = k2;
                    for (int m = k2; m <= to; m++)
                    {
                        bool endOfList = m == to || (d == 0 && (st[m].Is("from") || st[m].Is("into") || st[m].Is(")") || st[m].Is("union") || st[m].Is("where") || st[m].Is("order") || st[m].Is("group") || st[m].Is("limit")));
                        if (m < to && d > 0) { if (st[m].Is("(")) d++; else if (st[m].Is(")")) d--; continue; }
                        if (endOfList || st[m].Is(","))
                        {
                            if (m - itemStart >= 3 && st[itemStart].Kind == K.Id && !Keywords.Contains(st[itemStart].Text) && st[itemStart + 1].Is("="))
                            {
                                T alias = st[itemStart];
                                st.RemoveRange(itemStart, 2); m -= 2; to -= 2;
                                st.Insert(m, new T(K.Id, "AS")); st.Insert(m + 1, alias); m += 2; to += 2;
                            }
                            if (endOfList) break;
                            itemStart = m + 1; continue;
                        }
                        if (st[m].Is("(")) d++;
                    }
                }
            }
            return to;
        }

        // T-SQL type name -> PostgreSQL's; char/varchar without a length are 30 long, (max) is text
        static List<T> MapType(List<T> type)
        {
            var r = new List<T>();
            if (type.Count == 0) return r;
            string name = type[0].Text, mapped;
            if (!Types.TryGetValue(name, out mapped)) mapped = name;
            bool isChar = Regex.IsMatch(mapped, "^(var)?char$", RegexOptions.IgnoreCase);
            if (type.Count > 2 && type[2].Is("max")) r.Add(new T(K.Id, isChar ? "text" : mapped));
            else
            {
                r.Add(new T(K.Id, mapped));
                if (type.Count > 1 && !mapped.Contains("(")) r.AddRange(type.Skip(1));
                else if (type.Count == 1 && isChar) r.Add(new T(K.Id, "(30)"));
            }
            return r;
        }

        // Spelling of result column names: as the command text spells them (PostgreSQL gives them in lower case)
        public static Func<string, string> Names(string text)
        {
            var map = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            foreach (var t in Tokenize(text ?? "")) if (t.Kind == K.Id && !map.ContainsKey(t.Text)) map[t.Text] = t.Text;
            return n => { string o; return map.TryGetValue(n, out o) && string.Equals(o, n, StringComparison.OrdinalIgnoreCase) ? o : SchemaName(n); };
        }

        static Func<string, string> _schemaNames = n => n;
        public static string SchemaName(string n) { return _schemaNames(n); }
        internal static void SetSchemaNames(IEnumerable<string> names)
        {
            var m = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            foreach (var s in names) if (!m.ContainsKey(s)) m[s] = s;
            _schemaNames = n => { string o; return m.TryGetValue(n, out o) ? o : n; };
        }

        internal static IEnumerable<int> ParamNumbers(string sql)
        {
            return Regex.Matches(sql, @"@p(\d+)\b").Cast<Match>().Select(m => int.Parse(m.Groups[1].Value)).Distinct();
        }
    }
}
