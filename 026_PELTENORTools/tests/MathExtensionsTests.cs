/*
 * Checks that Truncate cuts digits past the given count without rounding and keeps shorter values
 * unchanged.
 */
using PELTENOR.Tools.Maths;
using Xunit;

namespace PELTENOR.Tools.Tests
{
    public class MathExtensionsTests
    {
        [Fact]
        public void Truncate_KeepsAValueThatHasNoMoreDecimalsAndCutsTheRest()
        {
            Assert.Equal(0.29, 0.29.Truncate(2));
            Assert.Equal(0.12, 0.1234.Truncate(2));
        }
    }
}
