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
        (@"\s+SET\s+(FMTONLY|NO_BROWSETABLE)\s+OFF\s*$", ""), // SqlClient's KeyInfo wrapper ends the SELECT's line with these
        (@"^TRUNCATE\s+TABLE\b", "DELETE FROM"),
        (@"^ALTER\s+TABLE\s+(\S+)\s+ALTER\s+COLUMN\s+(\S+)\s.*$", "SELECT $2 FROM $1 WHERE 0"), // SQLite keeps no column sizes: the column need only exist
        (@"^DELETE\s+(\w+)\s+FROM\s+\1\b", "DELETE FROM $1"),
        (@"(\bLIKE\s+'[^']*?)\[([_%])\]([^']*')", "$1\\$2$3 ESCAPE '\\'"), // [_] is a plain _ in a LIKE pattern
        (@"\bWITH\s*\(\s*NOLOCK\s*\)", ""),
        (@"(\s+BETWEEN\s+)'(\d{4})(\d\d)(\d\d)'\s+AND\s+'(\d{4})(\d\d)(\d\d)'", "$1'$2-$3-$4' AND '$5-$6-$7'"), // SQL Server reads 'yyyyMMdd' as a date against a date
        (@"\bCONVERT\s*\(\s*DATE\s*,\s*([\w.\[\]]+)\s*\)", "date($1)"),
        (@"\bsys\.databases\b", "(SELECT value AS name FROM json_each(databases()))"),
        (@"\bsys\.tables\b", "(SELECT object_id, name FROM sys.objects WHERE type = 'U')"),
        (@"\bsyscolumns\b", "(SELECT m.rowid AS id, c.name AS name, c.cid + 1 AS colid FROM sqlite_master m JOIN pragma_table_info(m.name) c WHERE m.type IN ('table','view'))"),
        (@"\bsys\.objects\b", "(SELECT rowid AS object_id, name COLLATE NOCASE AS name, CASE type WHEN 'table' THEN 'U' ELSE 'V' END AS type FROM sqlite_master WHERE type IN ('table','view') AND name NOT LIKE 'sqlite^_%' ESCAPE '^')"),
        (@"\binformation_schema\.TABLES\b", "(SELECT name COLLATE NOCASE AS TABLE_NAME, 'dbo' AS TABLE_SCHEMA, CASE type WHEN 'table' THEN 'BASE TABLE' ELSE 'VIEW' END AS TABLE_TYPE FROM sqlite_master WHERE type IN ('table','view') AND name NOT LIKE 'sqlite^_%' ESCAPE '^')"),
        (@"\binformation_schema\.VIEWS\b", "(SELECT name COLLATE NOCASE AS TABLE_NAME, 'dbo' AS TABLE_SCHEMA FROM sqlite_master WHERE type = 'view')"),
        (@"\binformation_schema\.ROUTINES\b", "(SELECT '' AS ROUTINE_NAME, '' AS ROUTINE_TYPE WHERE 0)"), // SQLite keeps no procedures or functions
        (@"\binformation_schema\.Columns\b", "(SELECT m.name AS TABLE_NAME, c.name AS COLUMN_NAME FROM sqlite_master m JOIN pragma_table_info(m.name) c WHERE m.type = 'table')"),
        (@"\bSCOPE_IDENTITY\s*\(\s*\)|@@IDENTITY", "last_insert_rowid()"),
        (@"@@ROWCOUNT\b", "changes()"),
        (@"\b(BIG)?INT\s+(NOT\s+NULL\s+)?IDENTITY\s*(\(\s*\d+\s*,\s*\d+\s*\))?\s*(NOT\s+NULL\s*)?(PRIMARY\s+KEY(\s+CLUSTERED)?)?", "INTEGER PRIMARY KEY AUTOINCREMENT"),
        (@"(?<=^CREATE\s+TABLE\b.*),(?=\s*\)\s*$)", ""), // SQL Server takes a comma after the last column
    };

    // function -> template over its (balanced) arguments; an argument left out is NULL
    static readonly (string, string)[] Functions =
    {
        ("OBJECT_ID", "(SELECT rowid FROM sqlite_master WHERE name = trim({0}, '[]') COLLATE NOCASE AND type IN ('table','view') AND ({1} IS NULL OR upper({1}) = CASE type WHEN 'table' THEN 'U' ELSE 'V' END))"),
        ("YEAR", "CAST(strftime('%Y',{0}) AS INTEGER)"),
        ("MONTH", "CAST(strftime('%m',{0}) AS INTEGER)"),
    };

    static readonly string[] Starts = { "SELECT", "INSERT", "UPDATE", "DELETE", "CREATE", "DROP", "ALTER", "DECLARE", "EXEC", "EXECUTE", "BEGIN", "COMMIT", "ROLLBACK", "SET", "TRUNCATE" };

    // Returns the SQLite text of one T-SQL statement, or null when SQLite has nothing to do for it.
    // db: the session's database, which a three-part name Db.[dbo].Table may name.
    public static string Translate(string s, string db)
    {
        s = s.Trim();
        if (s.Length == 0 || Regex.IsMatch(s, @"^SET\s+[A-Z_]", I)) return null;
        if (Regex.IsMatch(s, @"^BEGIN\s+TRAN(SACTION)?\b", I)) return "BEGIN";
        if (Regex.IsMatch(s, @"^COMMIT\b", I)) return "COMMIT";
        if (Regex.IsMatch(s, @"^ROLLBACK\b", I)) return "ROLLBACK";
        s = Regex.Replace(s, @"(?<![\w.\]])\[?(\w+)\]?\.(\[dbo\]|dbo)?\.(?=[\[\w])", m => m.Groups[1].Value.Equals(db, StringComparison.OrdinalIgnoreCase) ? "" : m.Value, I);
        foreach (var (p, r) in Rules) s = Regex.Replace(s, p, r, I);
        foreach (var (f, t) in Functions)
        {
            var re = new Regex(@"\b" + f + @"\s*\(", I);
            for (var m = re.Match(s); m.Success; m = re.Match(s, m.Index + 1))
            {
                int a = m.Index + m.Length, e = a, depth = 1;
                for (; e < s.Length && depth > 0; e++) depth += s[e] == '(' ? 1 : s[e] == ')' ? -1 : 0;
                s = s[..m.Index] + string.Format(t, [.. Args(s[a..(e - 1)]), "NULL", "NULL"]) + s[e..];
            }
        }
        var top = Regex.Match(s, @"^(SELECT\s+(DISTINCT\s+)?)TOP\s*\(?\s*(\d+|@\w+)\s*\)?", I);
        if (top.Success) s = top.Groups[1].Value + s[top.Length..] + " LIMIT " + top.Groups[3].Value;
        return s;
    }

    // The positions of s, from 'from' on, that stand outside quotes and parentheses.
    static IEnumerable<int> TopLevel(string s, int from)
    {
        int depth = 0;
        bool quoted = false;
        for (int i = from; i < s.Length; i++)
        {
            if (s[i] == '\'') quoted = !quoted;
            else if (!quoted && s[i] is '(' or ')') depth += s[i] == '(' ? 1 : -1;
            else if (!quoted && depth == 0) yield return i;
        }
    }

    // Splits a function's arguments at the commas outside parentheses and quotes.
    static List<string> Args(string s)
    {
        var list = new List<string>();
        int from = 0;
        foreach (var i in TopLevel(s, 0))
            if (s[i] == ',') { list.Add(s[from..i]); from = i + 1; }
        list.Add(s[from..]);
        return list;
    }

    // IF condition statement, or IF condition BEGIN statements END: the condition as a SELECT of 1 or 0, and the statements.
    public static (string Test, string Body)? If(string s, string db)
    {
        var m = Regex.Match(s, @"^IF\b", I);
        if (!m.Success) return null;
        foreach (var i in TopLevel(s, m.Length))
            if (char.IsLetter(s[i]) && !(char.IsLetterOrDigit(s[i - 1]) || s[i - 1] is '_' or '@' or '[' or '.')
                && Regex.Match(s[i..], @"^[A-Za-z]+").Value.ToUpperInvariant() is var w && Array.IndexOf(Starts, w) >= 0)
            {
                var body = Regex.Match(s[i..], @"^BEGIN\b(.*)\bEND\s*;?\s*$", I);
                return ("SELECT CASE WHEN " + Translate(s[m.Length..i], db) + " THEN 1 ELSE 0 END", body.Success ? body.Groups[1].Value : s[i..]);
            }
        return null;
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
