using Microsoft.Data.Sqlite;
var c = new SqliteConnection("Data Source=:memory:"); c.Open();
var cmd = c.CreateCommand(); cmd.CommandText = "CREATE TABLE t(a DECIMAL(18,2), b INT, d DATETIME); INSERT INTO t VALUES(1.5,2,'x');"; cmd.ExecuteNonQuery();
foreach (var q in new[]{"SELECT a, b AS bb, d, count(*), null, 1.5 FROM t", "SELECT a, b FROM t WHERE 0"}) {
cmd.CommandText = q;
using var r = cmd.ExecuteReader();
for (int i=0;i<r.FieldCount;i++) Console.WriteLine(r.GetName(i)+" "+r.GetDataTypeName(i));
var st = r.GetSchemaTable();
foreach (System.Data.DataRow row in st.Rows) Console.WriteLine(row["ColumnName"]+" | "+row["DataTypeName"]+" | "+row["BaseTableName"]+" | "+row["BaseColumnName"]);
}
