// Stands in for Microsoft SQL Server for the project's tests and local runs:
// the one place where the project's T-SQL is split into statements and adapted to SQLite.
using System.Text;
using System.Text.RegularExpressions;

static class TSql
{
    const RegexOptions I = RegexOptions.IgnoreCase | RegexOptions.Singleline;

    // pattern -> replacement, applied in order to every statement
    static readonly (string, string)[] Rules =
    {
        (@"(\[dbo\]|\bdbo)\.", ""),
        (@"\bISNULL\s*\(", "IFNULL("),
        (@"\bLEN\s*\(", "LENGTH("),
        (@"\bGETDATE\s*\(\s*\)", "strftime('%Y-%m-%d %H:%M:%f','now','localtime')"),
        (@"\bN'", "'"),
        (@"\b0x([0-9A-F]*)\b", "X'$1'"),
        (@"\(\s*MAX\s*\)", ""),
        (@"(\[[^\]\['\r\n]*?)Ñ", "$1ñ"), // identifiers are case-insensitive in SQL Server, beyond ASCII too: [AÑO] is the column Año
        (@"\binformation_schema\.Columns\b", "(SELECT m.name AS TABLE_NAME, c.name AS COLUMN_NAME FROM sqlite_master m JOIN pragma_table_info(m.name) c WHERE m.type = 'table')"),
        (@"\bSCOPE_IDENTITY\s*\(\s*\)|@@IDENTITY", "last_insert_rowid()"),
        (@"@@ROWCOUNT\b", "changes()"),
        (@"\b(BIG)?INT\s+(NOT\s+NULL\s+)?IDENTITY\s*(\(\s*\d+\s*,\s*\d+\s*\))?\s*(NOT\s+NULL\s+)?PRIMARY\s+KEY(\s+CLUSTERED)?", "INTEGER PRIMARY KEY AUTOINCREMENT"),
    };

    // function -> template over its (balanced) argument
    static readonly (string, string)[] Functions =
    {
        ("YEAR", "CAST(strftime('%Y',{0}) AS INTEGER)"),
        ("MONTH", "CAST(strftime('%m',{0}) AS INTEGER)"),
    };

    static readonly string[] Starts = { "SELECT", "INSERT", "UPDATE", "DELETE", "CREATE", "DROP", "ALTER", "DECLARE", "EXEC", "EXECUTE", "BEGIN", "COMMIT", "ROLLBACK", "SET", "TRUNCATE" };

    // Returns the SQLite text of one T-SQL statement, or null when SQLite has nothing to do for it.
    public static string Translate(string s)
    {
        s = s.Trim();
        if (s.Length == 0 || Regex.IsMatch(s, @"^SET\s+[A-Z_]", I)) return null;
        if (Regex.IsMatch(s, @"^BEGIN\s+TRAN(SACTION)?\b", I)) return "BEGIN IMMEDIATE";
        if (Regex.IsMatch(s, @"^COMMIT\b", I)) return "COMMIT";
        if (Regex.IsMatch(s, @"^ROLLBACK\b", I)) return "ROLLBACK";
        foreach (var (p, r) in Rules) s = Regex.Replace(s, p, r, I);
        foreach (var (f, t) in Functions)
        {
            var re = new Regex(@"\b" + f + @"\s*\(", I);
            for (var m = re.Match(s); m.Success; m = re.Match(s, m.Index + 1))
            {
                int a = m.Index + m.Length, e = a, depth = 1;
                for (; e < s.Length && depth > 0; e++) depth += s[e] == '(' ? 1 : s[e] == ')' ? -1 : 0;
                s = s[..m.Index] + string.Format(t, s[a..(e - 1)]) + s[e..];
            }
        }
        var top = Regex.Match(s, @"^(SELECT\s+(DISTINCT\s+)?)TOP\s*\(?\s*(\d+|@\w+)\s*\)?", I);
        if (top.Success) s = top.Groups[1].Value + s[top.Length..] + " LIMIT " + top.Groups[3].Value;
        return s;
    }

    // Splits a batch into statements at ';' and at line starts that begin a new statement; drops comments.
    public static List<string> Split(string sql)
    {
        var list = new List<string>();
        var sb = new StringBuilder();
        int depth = 0;
        for (int i = 0; i < sql.Length; i++)
        {
            char c = sql[i];
            if (c == '\'')
            {
                int e = i + 1;
                while (e < sql.Length && (sql[e] != '\'' || (e + 1 < sql.Length && sql[e + 1] == '\'' && ++e > 0))) e++;
                sb.Append(sql, i, Math.Min(e, sql.Length - 1) - i + 1);
                i = e;
                continue;
            }
            if (c == '-' && i + 1 < sql.Length && sql[i + 1] == '-') { while (i + 1 < sql.Length && sql[i + 1] != '\n') i++; continue; }
            if (c == '/' && i + 1 < sql.Length && sql[i + 1] == '*') { int e = sql.IndexOf("*/", i + 2); i = e < 0 ? sql.Length : e + 1; continue; }
            if (c == '(') depth++;
            if (c == ')') depth--;
            if ((c == ';' && depth == 0) || (c == '\n' && depth == 0 && NewStatement(sb.ToString().Trim(), sql, i + 1)))
            {
                if (sb.ToString().Trim().Length > 0) list.Add(sb.ToString().Trim());
                sb.Clear();
                if (c == ';') continue;
            }
            sb.Append(c);
        }
        if (sb.ToString().Trim().Length > 0) list.Add(sb.ToString().Trim());
        return list;
    }

    static bool NewStatement(string cur, string sql, int at)
    {
        var next = Regex.Match(sql[at..], @"^\s*([A-Za-z]+)\b").Groups[1].Value.ToUpperInvariant();
        if (cur.Length == 0 || Array.IndexOf(Starts, next) < 0) return false;
        string first = Regex.Match(cur, @"^\w+").Value.ToUpperInvariant(), last = Regex.Match(cur, @"\w+$").Value.ToUpperInvariant();
        if (next == "SELECT" && ((first == "INSERT" && !Regex.IsMatch(cur, @"\bVALUES\b", I)) || first is "CREATE" or "WITH" || last is "UNION" or "ALL" or "EXCEPT" or "INTERSECT" or "AS")) return false;
        if (next == "SET" && first == "UPDATE") return false;
        if (next is "DELETE" or "UPDATE" && last == "ON") return false;
        return true;
    }
}
