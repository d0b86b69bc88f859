// Stands in for Microsoft SQL Server for the project's tests and local runs:
// listens on a loopback port, speaks TDS (Tds.cs) and keeps each database in a SQLite file DIR/<name>.db.
// Usage: SqlServer --port 14330 --data DIR [--script DBNAME=FILE.sql ...]
using System.Net;
using System.Net.Sockets;
using System.Text.RegularExpressions;

int port = 14330;
string dir = ".";
var scripts = new List<string>();
for (int i = 0; i < args.Length - 1; i++)
{
    if (args[i] == "--port") port = int.Parse(args[++i]);
    else if (args[i] == "--data") dir = args[++i];
    else if (args[i] == "--script") scripts.Add(args[++i]);
}
Directory.CreateDirectory(dir);
foreach (var s in scripts)
{
    var kv = s.Split('=', 2);
    using var db = Session.Open(dir, kv[0]);
    foreach (var chunk in Regex.Split(File.ReadAllText(kv[1]), @"^\s*GO\s*$", RegexOptions.Multiline | RegexOptions.IgnoreCase))
        foreach (var st in TSql.Split(chunk))
        {
            var q = TSql.Translate(st, kv[0]);
            if (q == null) continue;
            using var cmd = db.CreateCommand();
            cmd.CommandText = q;
            try { cmd.ExecuteNonQuery(); }
            catch (Exception ex) { Console.Error.WriteLine($"{kv[1]}: {ex.Message}\n{q}"); return 1; }
        }
}
var listener = new TcpListener(IPAddress.Loopback, port);
listener.Start();
Console.WriteLine("ready");
while (true)
{
    var client = listener.AcceptTcpClient();
    new Thread(() => new Session(client, dir).Run()) { IsBackground = true }.Start();
}
