using System.Globalization;
using Evvovo.Cape.Common.Env.Properties;

namespace Evvovo.Cape.Common.Env.Impl
{
    /// <summary>
    /// Provides helper methods for accessing a CAPE environment.
    /// </summary>
    public static class EnvTypeUtils
    {
        /// <summary>
        /// Parses an environment type from a string.
        /// P - Productive, T - Test, D - Development
        /// </summary>
        /// <param name="value">The value to parse.</param>
        /// <returns>Environment type.</returns>
        public static EnvType Parse(string value)
        {
            if (string.IsNullOrEmpty(value))
                return EnvType.Unknown;

            // Matching is case-sensitive for the one-letter keys; "G" maps to Test and "U" to
            // Development as extra aliases.
            switch (value)
            {
                case "P":
                    return EnvType.Productive;
                case "T":
                case "G":
                    return EnvType.Test;
                case "D":
                case "U":
                    return EnvType.Development;
                default:
                    // Accepts enum names ignoring case, such as "test". A numeric string also
                    // parses, even one with no defined member, e.g. "7" yields EnvType value 7.
                    if (!System.Enum.TryParse(value, true, out EnvType t))
                        t = EnvType.Unknown;
                    return t;
            }
        }

        /// <summary>
        /// Gets the key for the specified env type.
        /// This is a DB key (P,T,D) or null.
        /// </summary>
        public static string GetKey(EnvType envType)
        {
            // Returns only P, T or D, so Parse(GetKey(x)) gives x back for the three known types;
            // Unknown gives null.
            switch (envType)
            {
                case EnvType.Productive:
                    return "P";
                case EnvType.Test:
                    return "T";
                case EnvType.Development:
                    return "D";
                default:
                    return null;
            }
        }

        /// <summary>
        /// Gets a human readable name.
        /// </summary>
        public static string ToString(EnvType type)
        {
            switch (type)
            {
                case EnvType.Productive:
                    return Resources.EnvProd;
                case EnvType.Test:
                    return Resources.EnvTest;
                case EnvType.Development:
                    return Resources.EnvDevelopment;
                default:
                    return Resources.EnvUnknown;
            }
        }

        /// <summary>
        /// Converts a registry value like 'RED' into a type.
        /// </summary>
        public static EnvType FromColor(string color, out bool includePrerelease)
        {
            includePrerelease = false;
            if (color == null)
                return EnvType.Unknown;

            // Compared in lower case, so "RED", "Red" and "red" all give Productive.
            switch (color.ToLowerInvariant())
            {
                case "red": // Productive
                    return EnvType.Productive;
                case "orange": // Productive + Prereleases
                    // Orange is the only color that sets the prerelease flag; every other path
                    // leaves it false.
                    includePrerelease = true;
                    return EnvType.Productive;
                case "yellow": // Test
                    return EnvType.Test;
                case "green": // Development
                    return EnvType.Development;
                default:
                    return EnvType.Unknown;
            }
        }

        /// <summary>
        /// Converts a type into a registry value like 'RED'.
        /// </summary>
        public static string ToColor(EnvType type, bool includePrerelease)
        {
            // Inverse of FromColor: ToColor(Productive, true) gives "ORANGE", and the flag is
            // ignored for other types.
            switch (type)
            {
                case EnvType.Productive: // Productive
                    return includePrerelease ? "ORANGE" : "RED";
                case EnvType.Test: // Test
                    return "YELLOW";
                case EnvType.Development: // Development
                    return "GREEN";
                default:
                    return null;
            }
        }

        /// <summary>
        /// Translates a color from MachineEnv.
        /// </summary>
        /// <param name="colorName">Name of the color.</param>
        /// <param name="culture">The language.</param>
        /// <returns>Translated color.</returns>
        public static string TranslateColor(string colorName, CultureInfo culture)
        {
            // A null color, e.g. from ToColor on Unknown, shows as "???" instead of failing the
            // resource lookup.
            if (colorName == null)
                return "???";

            // The resource name is "EnvColor" plus the color as given, so "RED" looks up
            // "EnvColorRED"; without an entry the raw color name is returned.
            var res = Resources.ResourceManager.GetString("EnvColor" + colorName, culture);
            return res ?? colorName;
        }
    }
}
