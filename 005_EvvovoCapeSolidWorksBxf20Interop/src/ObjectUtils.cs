/*
 * Combines several field values into one hash code by folding each value's hash into a running
 * total that starts from a fixed seed.
 */
namespace Evvovo.Cape.SolidWorks.Bxf20.Interop
{
    using System.Collections.Generic;

    public static class ObjectUtils
    {
        public static int GetHashCode(params object[] fieldValues)
        {
            // The cast selects the sequence overload; without it this call would bind to itself.
            return ObjectUtils.GetHashCode((IEnumerable<object>)fieldValues);
        }

        public static int GetHashCode(IEnumerable<object> fieldValues)
        {
            int hash = 17;

            foreach (var val in fieldValues)
                hash = (hash * 23) + (val != null ? val.GetHashCode() : 0);
            return hash;
        }
    }
}
