using System.Globalization;

namespace Evvovo.Cape.Common.Env.Impl
{
    /// <summary>
    /// Represents the global CAPE environment.
    /// </summary>
    public class CapeEnvironment : ICapeEnvironment
    {
        /// <summary>
        /// Gets the language.
        /// </summary>
        public CultureInfo Language { get; }

        /// <summary>
        /// Gets the environment type.
        /// </summary>
        public EnvType Type { get; }

        /// <summary>
        /// Creates a new environment instance.
        /// </summary>
        public CapeEnvironment(EnvType type, CultureInfo language = null)
        {
            Type = type;
            // A null language falls back to the UI culture of the thread that builds the instance.
            Language = language ?? CultureInfo.CurrentUICulture;
        }

        /// <summary>
        /// Returns a string that represents the current object.
        /// </summary>
        /// <returns>
        /// A string that represents the current object.
        /// </returns>
        public override string ToString()
        {
            return EnvTypeUtils.ToString(this.Type);
        }
    }
}
