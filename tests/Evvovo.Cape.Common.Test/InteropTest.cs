/*
 * ObjectUtils.GetHashCode must match for equal argument lists, nulls included, and differ when the
 * same arguments come in another order.
 */
using Evvovo.Cape.SolidWorks.Bxf20.Interop;
using Xunit;

namespace Evvovo.Cape.Common.Test
{
    public class InteropTest
    {
        [Fact]
        public void GetHashCode_DependsOnValuesAndOrder()
        {
            Assert.Equal(ObjectUtils.GetHashCode(1, "a", null), ObjectUtils.GetHashCode(1, "a", null));
            Assert.NotEqual(ObjectUtils.GetHashCode(1, 2), ObjectUtils.GetHashCode(2, 1));
        }
    }
}
