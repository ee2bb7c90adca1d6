using System;
using System.Xml.Serialization;

namespace Evvovo.Cape.Common.Env.Util
{
    /// <summary>
    /// Special string for environment dependend values.
    /// This type is predefined in the gui.
    /// </summary>
    [Serializable, XmlRoot, XmlType]
    public class EnvString : EnvValue<string>
    {
        /// <summary>
        /// Creates a new empty instance.
        /// </summary>
        public EnvString()
        {
        }
    }
}
