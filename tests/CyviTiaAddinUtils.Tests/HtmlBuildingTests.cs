/*
 * Tests HTMLCleaner.CleanHTML with the RemoveDivs option on or off, saving and restoring the
 * static option around each case.
 */
using System;
using Xunit;

namespace CyviTia.AddinUtils.Tests
{
    public class HtmlBuildingTests
    {
        /// <summary>
        /// A numeric no-break-space entity comes back as &amp;nbsp;, and with RemoveDivs an
        /// unfinished trailing div is dropped.
        /// </summary>
        [Theory]
        [InlineData("<p>Fred&#160;Bloggs</p>", false, "<p>Fred&nbsp;Bloggs</p>")]
        [InlineData("<p>See you then.</p><div class=", true, "<p>See you then.</p>")]
        public void CleanedHtmlKeepsItsTextAndEntities(string html, bool removeDivs, string expected)
        {
            bool option = PfTOptions.RemoveDivs;
            PfTOptions.RemoveDivs = removeDivs;
            try
            {
                Assert.Equal(expected, HTMLCleaner.CleanHTML(html));
            }
            finally
            {
                PfTOptions.RemoveDivs = option;
            }
        }
    }
}
