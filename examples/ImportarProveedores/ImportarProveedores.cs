using System;
using System.Windows.Forms;
using AuditaNET.Forms.Utilerias;
using LORVAVEX.PROCNASA;
using LORVAVEX.PROCNASA.BusinessLayer;
using LORVAVEX.PROCNASA.DataAccess;

namespace ImportarProveedores
{
    /// <summary>
    /// Ejemplo de uso de AuditaNET: hace la parte del programa anfitrión (la configuración de lorvavex.sys, el usuario de la
    /// línea de comandos, el proyecto concentrador de Projects.sys) y abre la forma que importa proveedores y clientes.
    /// Uso: ImportarProveedores USUARIO CLAVE PROYECTO [auto]; con "auto" la importación corre al abrir y la forma se cierra.
    /// </summary>
    static class ImportarProveedores
    {
        [STAThread]
        static int Main(string[] args)
        {
            if (args.Length < 3)
            {
                Console.WriteLine("Uso: ImportarProveedores USUARIO CLAVE PROYECTO [auto]");
                return 2;
            }
            // La configuración y el usuario, como el inicio de DownloadFIEL.
            GLOBAL.CONFIG = new CLS_Config99("Lorvavex");
            GLOBAL.CONFIG.Read();
            if (!SqlHelper.VerifyDatabaseConnection(GLOBAL.CONFIG.SystemConnectionString))
            {
                Console.WriteLine("No hay conexión a la base de datos, o verificar lorvavex.sys");
                return 1;
            }
            if (!CLS_USUARIO.ExistUsuario_(args[0], args[1]))
            {
                Console.WriteLine("No existe el usuario");
                return 1;
            }
            GLOBAL.gUsuario = CLS_USUARIO.GetUsuaurioByLogin_(args[0]);

            try
            {
                // El proyecto elegido al abrir es el concentrador; la forma lo toma de CONFIG.
                var form = new xANU240010 { isAuto = args.Length > 3 && args[3] == "auto" };
                form.VerifySelectProject(args[2]);
                Application.Run(form);
                return 0;
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex.Message);
                return 1;
            }
        }
    }
}
