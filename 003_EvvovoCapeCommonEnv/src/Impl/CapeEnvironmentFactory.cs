/*
 * Builds the environment that CapeSystem.Environment falls back to when Initialize was not called,
 * reading type and language from the current user's Software\CAPE key.
 */
using System.Globalization;
using Microsoft.Win32;

namespace Evvovo.Cape.Common.Env.Impl
{
    /// <summary>
    /// Creates a new <see cref="ICapeEnvironment"/> instance.
    /// </summary>
    internal static class CapeEnvironmentFactory
    {
        /// <summary>
        /// Creates a new instance.
        /// </summary>
        public static ICapeEnvironment Create()
        {
            var type = EnvType.Unknown;
            var lang = CultureInfo.CurrentUICulture;

            using (var userKey = Registry.CurrentUser.OpenSubKey("Software\\CAPE"))
                if (userKey != null)
                {
                    // A missing CAPE_ENV value gives null, which Parse maps to Unknown; G and U
                    // also map to Test and Development.
                    type = EnvTypeUtils.Parse(userKey.GetValue("CAPE_ENV")?.ToString());
                    var strLang = userKey.GetValue("Language")?.ToString();
                    if (!string.IsNullOrEmpty(strLang))
                        lang = CultureInfo.GetCultureInfo(strLang);
                }

            return new CapeEnvironment(type, lang);
        }
    }
}
