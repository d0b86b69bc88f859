using System;
using System.Diagnostics;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Xml.Serialization;
using LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects;
using LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer;
using LORVAVEX.PROCNASA;
using LORVAVEX.PROCNASA.BusinessLayer;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace AuditaNET.Tests
{
    /// <summary>
    /// Starts the SQL Server stand-in (stubs/SqlServer) on a free loopback port with three project databases P1, P2, P3
    /// made from the framework's schema, lists them in Projects.sys beside the tests (projects 1, 2, 3) and logs a user in.
    /// </summary>
    public class ImportFixture : IDisposable
    {
        private readonly Process server;
        private readonly string dataFolder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
        public string Server { get; }

        public ImportFixture()
        {
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            int port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            Server = "127.0.0.1," + port;

            string root = AppDomain.CurrentDomain.BaseDirectory;
            while (!File.Exists(Path.Combine(root, "Enterprise.sln"))) root = Path.GetDirectoryName(root.TrimEnd(Path.DirectorySeparatorChar));
            string schema = Path.Combine(root, "Lorvavex", "Database", "lorvavex.sql");
            // For example: --script P1="<schema>" --script P2="<schema>" --script P3="<schema>",
            // all three built from the same schema file.
            string scripts = string.Join(" ", new[] { "P1", "P2", "P3" }.Select(db => $"--script {db}=\"{schema}\""));
            server = Process.Start(new ProcessStartInfo("dotnet", $"\"{Path.Combine(root, "stubs", "SqlServer", "bin", "Debug", "SqlServer.dll")}\" --port {port} --data \"{dataFolder}\" {scripts}")
            { UseShellExecute = false, RedirectStandardOutput = true });
            // A null line means the child's output closed, so it exited before printing ready, as
            // when its dll has not been built.
            for (string line; (line = server.StandardOutput.ReadLine()) != "ready";)
                if (line == null) throw new Exception("The SQL Server stand-in did not start");

            var projects = Enumerable.Range(1, 3).Select(i => new CLS_ProjectInfo
            {
                Id = i, ConfigurationName = "Proyecto " + i, PasswordServer = Server, PasswordUser = "sa", PasswordPassword = "x",
                EbookDatabase = "P" + i, PasswordDatabase = "P" + i, EstuderDatabase = "P" + i
            }).ToList();
            // File.Create overwrites any project list left in the output folder.
            using (var file = File.Create(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, CLS_Project.FileName)))
                new XmlSerializer(typeof(List<CLS_ProjectInfo>)).Serialize(file, projects);

            GLOBAL.CONFIG = new CLS_Config99("AuditaNET");
            GLOBAL.gUsuario = new CLS_USUARIO { ID = 1, Login = "ana" };
        }

        public string ConnectionString(string db) => $"server={Server};uid=sa;pwd=x;database={db}";

        public void Dispose()
        {
            SqlConnection.ClearAllPools();
            if (!server.HasExited) server.Kill();
            // Waiting for the exit lets the child release its database files before their folder
            // is deleted.
            server.WaitForExit();
            File.Delete(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, CLS_Project.FileName));
            Directory.Delete(dataFolder, true);
        }
    }
}
