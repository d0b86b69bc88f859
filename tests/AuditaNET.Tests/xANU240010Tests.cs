/*
 * Tests the xANU240010 form's supplier-and-client merge by running it in automatic mode against
 * seeded project databases and reading the results back. Project resets and seeds one database.
 * RunAuto writes the hub file into a fresh temporary folder, makes that folder the current
 * directory, opens the form on project 1 and then restores the directory. The facts then compare
 * the central project's suppliers, clients and process log rows with the expected outcome.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using AuditaNET.Forms.Utilerias;
using LORVAVEX.PROCNASA.DataAccess;
using Xunit;

namespace AuditaNET.Tests
{
    /// <summary>The suppliers-and-clients import through the form's own code, as its automatic mode runs it from Load.</summary>
    public class xANU240010Tests : IClassFixture<ImportFixture>
    {
        /// <summary>
        /// Shared across the facts in this class; it maps a database name such as "P1" to its
        /// connection string.
        /// </summary>
        private readonly ImportFixture db;

        public xANU240010Tests(ImportFixture db) { this.db = db; }

        private void Execute(string database, string query, params object[] values) =>
            SqlHelper.ExecuteNonQuery(query, db.ConnectionString(database), values.Select((v, i) => new SqlParameter("@p" + i, v)).ToArray());

        private DataTable Read(string database, string query) => SqlHelper.ExecuteDatatable(query, db.ConnectionString(database));

        /// <summary>Each project's company and books start afresh: company RFC, suppliers and clients by RFC.</summary>
        private void Project(string database, string rfc, string[] suppliers, string[] clients)
        {
            // Every seeding starts from empty tables, so each fact's results do not depend on what
            // an earlier fact left behind.
            foreach (var table in new[] { "CompanyInfo", "eSupplier", "eClient", "Est_Bitacora" }) Execute(database, "DELETE FROM " + table);
            // The process log table is dropped rather than emptied, so each run starts without it.
            Execute(database, "DROP TABLE IF EXISTS BITACORA_PROCESOS_BLACKLISTS");
            Execute(database, "INSERT INTO CompanyInfo (Rfc) VALUES (@p0)", rfc);
            foreach (var s in suppliers) Execute(database, "INSERT INTO eSupplier (RFC, RazonSocial, Calle) VALUES (@p0, @p1, @p2)", s, "Proveedor " + s, "Calle " + s);
            foreach (var c in clients) Execute(database, "INSERT INTO eClient (RFC, RazonSocial, CodigoPostal) VALUES (@p0, @p1, @p2)", c, "Cliente " + c, "01000");
        }

        /// <summary>Opens the form on the central project 1 in automatic mode from a working folder holding the given hub file.</summary>
        private void RunAuto(string hubXml)
        {
            // A unique folder per run keeps one run's hub file from being seen by another.
            string folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            if (hubXml != null) File.WriteAllText(Path.Combine(folder, "MultiEmpresaConfigHUB.xml"), hubXml);
            string previous = Environment.CurrentDirectory;
            // The form is left to find MultiEmpresaConfigHUB.xml relative to the current
            // directory, so the directory is switched before the form opens.
            Environment.CurrentDirectory = folder;
            try
            {
                using (var form = new xANU240010 { isAuto = true })
                {
                    // The project is chosen before ShowDialog, because Load does the automatic
                    // work as soon as the form is shown.
                    form.VerifySelectProject("1");
                    form.ShowDialog();
                }
            }
            finally
            {
                // Runs even if the form throws, so later facts see the original directory and no
                // leftover folder.
                Environment.CurrentDirectory = previous;
                Directory.Delete(folder, true);
            }
        }

        private string[] Rows(string database, string query) =>
            Read(database, query).Rows.Cast<DataRow>().Select(r => string.Join("|", r.ItemArray)).ToArray();

        /// <summary>
        /// Ordered by CVE_ENC so the steps can be compared as a sequence.
        /// </summary>
        private string[] Log() => Rows("P1", "SELECT DESCRIPCION_ACTIVIDAD, ESTATUS FROM BITACORA_PROCESOS_BLACKLISTS ORDER BY CVE_ENC");

        [Fact]
        public void Import_CopiesMissingSuppliersAndClientsOfProjectsWithTheCentralRfc()
        {
            // P1 and P2 share the central RFC and P3 does not, so P1 should gain only what P2
            // adds: SUP000002AA2 and CLI000002AA2.
            Project("P1", "AAA010101AAA", new[] { "SUP000001AA1" }, new[] { "CLI000001AA1" });
            Project("P2", "AAA010101AAA", new[] { "SUP000001AA1", "SUP000002AA2" }, new[] { "CLI000001AA1", "CLI000002AA2" });
            Project("P3", "BBB010101BBB", new[] { "SUP000003AA3" }, new[] { "CLI000003AA3" });

            // Each "id|rfc" pair becomes one Proyecto element in the hub XML.
            RunAuto("<MultiEmpresa>" + string.Concat(new[] { "1|AAA010101AAA", "2|AAA010101AAA", "3|BBB010101BBB" }.Select(p =>
                $"<Proyecto><ProjectId>{p.Split('|')[0]}</ProjectId><RFC>{p.Split('|')[1]}</RFC></Proyecto>")) + "</MultiEmpresa>");

            Assert.Equal(new[] { "SUP000001AA1", "SUP000002AA2" }, Rows("P1", "SELECT RFC FROM eSupplier ORDER BY Num_doc"));
            Assert.Equal(new[] { "Proveedor SUP000002AA2|Calle SUP000002AA2" }, Rows("P1", "SELECT RazonSocial, Calle FROM eSupplier WHERE RFC = 'SUP000002AA2'"));
            Assert.Equal(new[] { "CLI000001AA1", "CLI000002AA2|Cliente CLI000002AA2|01000" },
                Rows("P1", "SELECT RFC, RazonSocial, CodigoPostal FROM eClient ORDER BY Num_doc").Select(r => r.StartsWith("CLI000001AA1") ? "CLI000001AA1" : r));
            // The source projects stay unchanged after the merge.
            Assert.Equal(2, Read("P2", "SELECT * FROM eSupplier").Rows.Count);
            Assert.Equal(1, Read("P3", "SELECT * FROM eSupplier").Rows.Count);
            Assert.Equal(new[] { "UNIFICACION: INICIO|OK", "UNIFICACION: CONSULTAR PROYECTOS SEMESTRALES INICIO|OK", "UNIFICACION: UNIFICACION: VERIFICACION DE RFCs INICIO|OK",
                                 "UNIFICACION: VERIFICACION DE RFCs FIN|OK", "UNIFICACION: CONSULTAR PROYECTOS SEMESTRALES FIN|OK", "UNIFICACION: FIN|OK" }, Log());
            // The expected text ends with a trailing space.
            Assert.Equal(new[] { "SE UNIFICARON 2 DE 2 " }, Rows("P1", "SELECT OBSERVACIONES FROM BITACORA_PROCESOS_BLACKLISTS WHERE DESCRIPCION_ACTIVIDAD LIKE '%SEMESTRALES FIN'"));
            // No ConcentradoraInfo.xml beside the program: the log rows go to the central project, as its Estuder log says.
            Assert.StartsWith("Informacion|No existe la ruta: ", Rows("P1", "SELECT Tipo, Mensaje FROM Est_Bitacora").Single());
        }

        [Fact]
        public void Import_WithoutTheHubFileMergesNothingAndLogsTheError()
        {
            Project("P1", "AAA010101AAA", new[] { "SUP000001AA1" }, new string[0]);
            Project("P2", "AAA010101AAA", new[] { "SUP000002AA2" }, new string[0]);

            // With no hub file written, the RFC check and the semester step both log ERROR, while
            // the final FIN step still logs OK.
            RunAuto(null);

            Assert.Equal(new[] { "SUP000001AA1" }, Rows("P1", "SELECT RFC FROM eSupplier"));
            Assert.Equal(new[] { "UNIFICACION: INICIO|OK", "UNIFICACION: CONSULTAR PROYECTOS SEMESTRALES INICIO|OK", "UNIFICACION: UNIFICACION: VERIFICACION DE RFCs INICIO|OK",
                                 "UNIFICACION: VERIFICACION DE RFCs FIN|ERROR", "UNIFICACION: CONSULTAR PROYECTOS SEMESTRALES FIN|ERROR", "UNIFICACION: FIN|OK" }, Log());
        }
    }
}
