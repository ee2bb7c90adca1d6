using System;
using Evvovo.Cape.Common.Env.Impl;

namespace Evvovo.Cape.Common.Env
{
    /// <summary>
    /// Contains the current system context.
    /// </summary>
    public static class CapeSystem
    {
        /// <summary>
        /// Assigned once, either by Initialize or lazily on first read of Environment; the field is
        /// not locked, so two threads reading Environment first may each build an instance.
        /// </summary>
        private static ICapeEnvironment env;
        private static readonly Lazy<ICapeSetup> setup =
            new Lazy<ICapeSetup>(() => CapeSetupFactory.Create(), System.Threading.LazyThreadSafetyMode.PublicationOnly);

        /// <summary>
        /// Gets the setup of CAPE.
        /// </summary>
        public static ICapeSetup Setup
        {
            get { return setup.Value; }
        }

        /// <summary>
        /// Initializes the current environment instance with <paramref name="env"/>.
        /// </summary>
        /// <param name="env">The instance.</param>
        public static void Initialize(ICapeEnvironment env)
        {
            if (env == null) throw new ArgumentNullException(nameof(env));
            // Rejects a second call and any call after Environment was read, since that read
            // already filled the field from the registry.
            if (CapeSystem.env != null) throw new InvalidOperationException($"Already initialized. Please call this method at the very start of the application.");

            CapeSystem.env = env;
        }

        /// <summary>
        /// Gets the current environment.
        /// </summary>
        public static ICapeEnvironment Environment
        {
            get
            {
                // Falls back to the registry only when Initialize was never called.
                if (env == null)
                    env = CapeEnvironmentFactory.Create();

                return env;
            }
        }
    }
}
