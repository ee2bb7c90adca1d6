using System.Globalization;

namespace Evvovo.Cape.Common.Env
{
    /// <summary>
    /// Represents the global CAPE environment.
    /// </summary>
    public interface ICapeEnvironment
    {
        /// <summary>
        /// Gets the environment type.
        /// </summary>
        EnvType Type { get; }

        /// <summary>
        /// Gets the language.
        /// </summary>
        CultureInfo Language { get; }
    }
}
