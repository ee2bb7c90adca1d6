using System.Xml.Serialization;

namespace Evvovo.Cape.Common.Env
{
    /// <summary>
    /// Contains the environment type.
    /// </summary>
    [XmlType]
    public enum EnvType
    {
        /// <summary>
        /// Unknown/unspecified environment.
        /// </summary>
        [XmlEnum("")]
        Unknown = -1,

        /// <summary>
        /// Productive environment P
        /// </summary>
        [XmlEnum("P")]
        Productive = 0,

        /// <summary>
        /// Test environment T.
        /// </summary>
        [XmlEnum("T")]
        Test,

        /// <summary>
        /// Development environment D.
        /// </summary>
        [XmlEnum("D")]
        Development
    }
}
