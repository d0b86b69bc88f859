namespace AuditaNET.Properties
{
    /// <summary>The program's resources (Properties/Resources.resx).</summary>
    internal static class Resources
    {
        private static System.Resources.ResourceManager resourceMan;

        internal static System.Resources.ResourceManager ResourceManager
        {
            get
            {
                if (resourceMan == null)
                    resourceMan = new System.Resources.ResourceManager("AuditaNET.Properties.Resources", typeof(Resources).Assembly);
                return resourceMan;
            }
        }

        /// <summary>The program's name, the system key (CLAVE_SISTEMA) of its configuration.</summary>
        internal static string ProgramName => ResourceManager.GetString("ProgramName");
    }
}
