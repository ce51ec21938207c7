/*
 * Checks label lookups: a known tag gives its text and an unknown tag comes back as given, even
 * with arguments. Arguments are filled into the text in order, a trailing ':' or '...' is kept
 * after the text, and an empty tag gives an empty string.
 */
using Ixnetra.News.Resources;
using Xunit;

namespace Ixnetra.News.Tests
{
	public class ResourcesTests
	{
		[Fact]
		public void GetReadsTheLabelFile()
		{
			Assert.Equal("Ready", Tx.Get("LBL_READY"));
			Assert.Equal("NO_SUCH_TAG_%1", Tx.Get("NO_SUCH_TAG_%1", "x"));
			Assert.Equal("Untitled 3", Tx.Get("LBL_UNTITLED", "3"));
			Assert.Equal("2 of 5 selected", Tx.Get("LBL_SELECTED", "2", "5"));
			Assert.Equal("Ready:", Tx.Get("LBL_READY:"));
			Assert.Equal("Ready...", Tx.Get("LBL_READY..."));
			Assert.Equal("", Tx.Get(""));
		}
	}
}
