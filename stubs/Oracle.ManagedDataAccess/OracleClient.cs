// Stands in for Oracle.ManagedDataAccess.Client (ODP.NET managed driver): only the members the Guardata Core calls.
// There is no Oracle database on this machine: Open always fails with an OracleException, as the driver does when
// it cannot reach the server, and the adapter needs an open connection.
using System;
using System.Collections.Generic;
using System.Data;

namespace Oracle.ManagedDataAccess.Client
{
    public enum OracleDbType { Decimal, RefCursor }

    public class OracleException : Exception
    {
        public OracleException(string message) : base(message) { }
    }

    public class OracleConnection : IDisposable
    {
        public OracleConnection(string connectionString) { ConnectionString = connectionString; }
        public string ConnectionString { get; }
        public ConnectionState State => ConnectionState.Closed;

        public void Open()
        {
            throw new OracleException("ORA-12541: TNS:no listener (no hay servidor Oracle en esta máquina)");
        }

        public void Close() { }
        public void Dispose() { }
    }

    public class OracleParameter
    {
        public OracleParameter(string parameterName, OracleDbType oracleDbType) { ParameterName = parameterName; OracleDbType = oracleDbType; }
        public string ParameterName { get; set; }
        public OracleDbType OracleDbType { get; set; }
        public object Value { get; set; }
        public ParameterDirection Direction { get; set; } = ParameterDirection.Input;
    }

    public class OracleParameterCollection : List<OracleParameter>
    {
        public new OracleParameter Add(OracleParameter parameter) { base.Add(parameter); return parameter; }
        public OracleParameter Add(string name, OracleDbType dbType) => Add(new OracleParameter(name, dbType));
    }

    public class OracleCommand : IDisposable
    {
        public OracleConnection Connection { get; set; }
        public string CommandText { get; set; }
        public CommandType CommandType { get; set; } = CommandType.Text;
        public bool BindByName { get; set; }
        public OracleParameterCollection Parameters { get; } = new OracleParameterCollection();
        public void Dispose() { }
    }

    public class OracleDataAdapter : IDisposable
    {
        public OracleDataAdapter(OracleCommand selectCommand) { SelectCommand = selectCommand; }
        public OracleCommand SelectCommand { get; }

        public int Fill(DataSet dataSet, string srcTable)
        {
            // Fill throws without touching SelectCommand or its connection. The real adapter, like
            // any DbDataAdapter, opens a closed connection itself and closes it afterwards, so
            // there the failure would come from Open as an OracleException.
            throw new InvalidOperationException("La conexión de Oracle no está abierta");
        }

        public void Dispose() { }
    }
}
