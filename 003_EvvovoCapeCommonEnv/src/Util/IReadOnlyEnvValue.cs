namespace Evvovo.Cape.Common.Env.Util
{
    /// <summary>
    /// An environment dependend variable.
    /// </summary>
    /// <typeparam name="T">The value type.</typeparam>
    internal interface IReadOnlyEnvValue<T>
    {
        /// <summary>
        /// Gets the value for the specified environment.
        /// </summary>
        /// <param name="env">Environment to get.</param>
        /// <returns>The value or null.</returns>
        T this[EnvType env] { get; }
    }
}
