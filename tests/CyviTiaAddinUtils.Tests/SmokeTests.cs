using Xunit;

namespace CyviTia.AddinUtils.Tests
{
    public class SmokeTests
    {
        [Fact]
        public void LibraryLoads() => Assert.NotNull(typeof(AddinUtils).Assembly);
    }
}
