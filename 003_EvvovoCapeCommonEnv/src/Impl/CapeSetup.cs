using System.Globalization;
using Microsoft.Win32;

namespace Evvovo.Cape.Common.Env.Impl
{
    /// <summary>
    /// Immutable snapshot of the machine setup, read once by CapeSetupFactory and cached in
    /// CapeSystem.Setup.
    /// </summary>
    internal class CapeSetup : ICapeSetup
    {
        /// <summary>
        /// Gets the location of the setup.
        /// </summary>
        public string Location { get; }

        /// <summary>
        /// Gets the environment that was used to create the setup.
        /// </summary>
        public EnvType SetupType { get; }

        /// <summary>
        /// Gets whether we are using vCAPE or not.
        /// </summary>
        public bool Virtualized { get; }

        /// <summary>
        /// Gets whether the setup includes prerelease packages or not.
        /// 
        /// This only valid for when <see cref="SetupType"/> is Productive.
        /// </summary>
        public bool IncludePrereleasePackages { get; }

        /// <summary>
        /// Creates a new setup instance.
        /// </summary>
        public CapeSetup(EnvType setupType, bool includePrerelease, string location, bool virtualized)
        {
            this.SetupType = setupType;
            this.Location = location;
            this.IncludePrereleasePackages = includePrerelease;
            // IncludePrereleasePackages is stored as given, but FromColor only sets it together
            // with Productive.
            this.Virtualized = virtualized;
        }

        /// <summary>
        /// Returns a string that represents the current object.
        /// </summary>
        /// <returns>
        /// A string that represents the current object.
        /// </returns>
        public override string ToString()
        {
            // Display text is the translated setup color, e.g. Productive with prereleases gives
            // the "EnvColorORANGE" resource, or "ORANGE" if none exists.
            var str = EnvTypeUtils.TranslateColor(EnvTypeUtils.ToColor(SetupType, IncludePrereleasePackages), CultureInfo.CurrentUICulture);
            // A virtualized setup gets a "v" prefix, e.g. "vRED" when no translation exists.
            if (this.Virtualized)
                str = "v" + str;
            return str;
        }
    }
}
