namespace Evvovo.Cape.Common.Env
{
    /// <summary>
    /// Provides information about the CAPE setup.
    /// </summary>
    public interface ICapeSetup
    {
        /// <summary>
        /// Gets the environment that was used to create the setup.
        /// </summary>
        EnvType SetupType { get; }

        /// <summary>
        /// Gets the location of the setup.
        /// </summary>
        string Location { get; }

        /// <summary>
        /// Gets whether we are using vCAPE or not.
        /// </summary>
        bool Virtualized { get; }

        /// <summary>
        /// Gets whether the setup includes prerelease packages or not.
        /// 
        /// This only valid for when <see cref="SetupType"/> is Productive.
        /// </summary>
        bool IncludePrereleasePackages { get; }
    }
}
