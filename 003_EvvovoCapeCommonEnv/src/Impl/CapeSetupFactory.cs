/*
 * Builds the setup that CapeSystem.Setup creates lazily, from the machine's 64-bit registry view
 * and the user's vCAPE mode flag.
 */
using System;
using Microsoft.Win32;

namespace Evvovo.Cape.Common.Env.Impl
{
    /// <summary>
    /// Constructs a new ICapeSetup instance.
    /// </summary>
    internal static class CapeSetupFactory
    {
        public static ICapeSetup Create()
        {
            string location = null, strColor = null;

            // Registry64 reads the 64-bit view even from a 32-bit process; a missing key leaves
            // location and color null.
            using (var hkLM = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64))
            using (var userKey = hkLM.OpenSubKey("Software\\CAPE"))
                if (userKey != null)
                {
                    location = userKey.GetValue("Location")?.ToString();
                    strColor = userKey.GetValue("ProdEnvironmentColor")?.ToString();
                }

            var virtualized = IsVirtualized();
            // For example ORANGE gives Productive with prereleases, while a null or unknown color
            // gives Unknown.
            var type = EnvTypeUtils.FromColor(strColor, out var includePrerelease);

            return new CapeSetup(type, includePrerelease, location, virtualized);
        }

        /// <summary>
        /// Checks if the system is running in vCAPE mode.
        /// </summary>
        private static bool IsVirtualized()
        {
            var v = Registry.GetValue("HKEY_CURRENT_USER\\Environment", "vCAPEMode", null);
            if (v == null)
                return false;

            // Only the value Standard, in any letter case, counts as virtualized.
            return v.ToString().Equals("Standard", StringComparison.OrdinalIgnoreCase);
        }
    }
}
