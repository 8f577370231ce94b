using Xunit;

namespace RaldaZa.NetExtension.Tests
{
    public class RegEditTests
    {
        [Fact]
        public void MxOcxPath_IsEmptyAndNotRegistered_WhenTheEntryIsAbsent()
        {
            Assert.Equal("", RegEdit.GetMxOcxFilePath());
            Assert.False(RegEdit.IsMxOcxExist());
        }
    }
}
