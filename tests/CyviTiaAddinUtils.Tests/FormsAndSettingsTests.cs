/*
 * Two checks of static helpers: how a selected, focused tab is drawn, and whether Internet
 * Explorer's page margins are written to the current user's registry with a decimal point under a
 * German culture.
 */
using System.Drawing;
using System.Globalization;
using System.Threading;
using System.Windows.Forms;
using Microsoft.Win32;
using Xunit;

namespace CyviTia.AddinUtils.Tests
{
    public class FormsAndSettingsTests
    {
        [Fact]
        public void SelectedTabWithFocusIsDrawnAsSelected()
        {
            using (var tabs = new TabControl())
            using (var bitmap = new Bitmap(120, 40))
            using (var g = Graphics.FromImage(bitmap))
            {
                tabs.TabPages.Add("Load");
                var bounds = new Rectangle(0, 0, 120, 40);
                // Draws tab 0 into the 120 by 40 bitmap with both the Selected and Focus states.
                FormUtils.DrawTabCtrlWithHorizontalTabCaptions(tabs, new DrawItemEventArgs(g, tabs.Font, bounds, 0, DrawItemState.Selected | DrawItemState.Focus), tabs);

                // A pixel just inside the bottom-right corner must be white.
                Assert.Equal(Color.White.ToArgb(), bitmap.GetPixel(118, 38).ToArgb());
            }
        }

        [Fact]
        public void BrowserMarginsAreWrittenWithADecimalPointInAnyCulture()
        {
            var pageSetup = @"HKEY_CURRENT_USER\Software\Microsoft\Internet Explorer\PageSetup";
            // The value is removed first so the method finds it missing and writes it.
            Registry.CurrentUser.CreateSubKey(@"Software\Microsoft\Internet Explorer\PageSetup").DeleteValue("margin_bottom", false);
            var culture = Thread.CurrentThread.CurrentCulture;
            // German formatting uses a comma, so a culture-formatted 0.75 would read "0,75".
            Thread.CurrentThread.CurrentCulture = new CultureInfo("de-DE");
            try
            {
                InternetExplorerUtils.SetInternetExplorerMarginsIfNecessary();
            }
            finally
            {
                // Restored in finally so a failure cannot leave the thread's culture German for
                // later tests.
                Thread.CurrentThread.CurrentCulture = culture;
            }
            Assert.Equal("0.75", Registry.GetValue(pageSetup, "margin_bottom", null));
        }
    }
}
