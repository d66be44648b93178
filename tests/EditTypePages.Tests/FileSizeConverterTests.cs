using EditorWizard;
using Xunit;

namespace EditTypePages.Tests
{
    public class FileSizeConverterTests
    {
        // The unit names and the pattern are hidden strings: their stand-in gives the pattern's
        // id (456), so a size under 1 KiB comes back as the pattern itself.
        [Fact]
        public void SizeUnderOneKilobyteIsFormattedWithThePatternOfTheFirstUnit()
        {
            Assert.Equal("456", FileSizeConverter.ToShortFileSize(500m));
        }
    }
}
