namespace Evvovo.Cape.Common.IO
{
    /// <summary>
    /// Defines the valid types of argument styles that can be specified
    /// when parsing a command line.
    /// </summary>
    public enum ArgumentStyle
    {
        /// <summary>
        /// Indicates that the arguments should be parsed using Windows command
        /// line syntax.
        /// </summary>
        Windows,

        /// <summary>
        /// Indicates that arguments should be parsed using the style used on
        /// Unix systems (ie, like arguments in a bash script).
        /// </summary>
        Unix
    } // enum ArgumentStyle
} // namespace Evvovo.Cape.Common.IO
