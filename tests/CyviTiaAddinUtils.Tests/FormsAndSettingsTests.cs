using System.Drawing;
using System.Windows.Forms;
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
                FormUtils.DrawTabCtrlWithHorizontalTabCaptions(tabs, new DrawItemEventArgs(g, tabs.Font, bounds, 0, DrawItemState.Selected | DrawItemState.Focus), tabs);

                Assert.Equal(Color.White.ToArgb(), bitmap.GetPixel(118, 38).ToArgb());
            }
        }
    }
}
