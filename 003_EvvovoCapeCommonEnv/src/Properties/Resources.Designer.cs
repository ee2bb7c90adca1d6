namespace Evvovo.Cape.Common.Env.Properties
{
    using System.Globalization;
    using System.Resources;

    /// <summary>
    /// Strongly-typed access to the strings of Resources.resx.
    /// </summary>
    internal static class Resources
    {
        private static ResourceManager resourceManager;

        internal static ResourceManager ResourceManager
        {
            get
            {
                if (resourceManager == null)
                    resourceManager = new ResourceManager("Evvovo.Cape.Common.Env.Properties.Resources", typeof(Resources).Assembly);
                return resourceManager;
            }
        }

        internal static CultureInfo Culture { get; set; }

        internal static string EnvDevelopment { get { return ResourceManager.GetString("EnvDevelopment", Culture); } }

        internal static string EnvProd { get { return ResourceManager.GetString("EnvProd", Culture); } }

        internal static string EnvTest { get { return ResourceManager.GetString("EnvTest", Culture); } }

        internal static string EnvUnknown { get { return ResourceManager.GetString("EnvUnknown", Culture); } }
    }
}
