using System;
using System.Linq;
using System.Drawing;
using System.Windows.Forms;
using CyviTia.AddinUtils.Forms;

namespace CyviTia.AddinUtils
{
    public static class FormUtils
    {
        static FormUtils()
        {
        }

        /// <summary>
        /// Uses RegManager
        /// </summary>
        /// <param name="frm"></param>
        public static void LoadSavedSizeAndPosition(Form frm)
        {
            // Each value is read separately. A missing height or width leaves the form's own size
            // unchanged.
            string savedHeight = RegManager.Read(RegManager.RegKeyFormHeight);
            if (!string.IsNullOrEmpty(savedHeight))
                frm.Height = System.Convert.ToInt32(savedHeight);
            string savedLeft = RegManager.Read(RegManager.RegKeyFormLeft);
            if (!string.IsNullOrEmpty(savedLeft))
            {
                int left = System.Convert.ToInt32(savedLeft);
                // Negative coordinates, such as those left by a window on a monitor to the left,
                // are pulled back to 0 so the form starts on screen. A missing value also gives 0.
                if (left > -1)
                    frm.Left = left;
                else
                    frm.Left = 0;
            }            
            else
            {
                frm.Left = 0;
            }
            string savedTop = RegManager.Read(RegManager.RegKeyFormTop);
            if (!string.IsNullOrEmpty(savedTop))
            {
                int top = System.Convert.ToInt32(savedTop);
                if (top > -1)
                    frm.Top = top;
                else
                    frm.Top = 0;
            }
            else
            {
                frm.Top = 0;
            }
            string savedWidth = RegManager.Read(RegManager.RegKeyFormWidth);
            if (!string.IsNullOrEmpty(savedWidth))
                frm.Width = System.Convert.ToInt32(savedWidth);
            string savedWindowState = RegManager.Read(RegManager.RegKeyFormWindowState);
            // A value not matching any state name, including a missing one, leaves WindowState as
            // it was.
            if (savedWindowState == "Normal")
            {
                frm.WindowState = FormWindowState.Normal;
            }
            else if (savedWindowState == "Minimized")
            {
                frm.WindowState = FormWindowState.Minimized;
            }
            else if (savedWindowState == FormWindowState.Maximized.ToString())
            {
                frm.WindowState = FormWindowState.Maximized;
            }
        }

        /// <summary>
        /// Saves the form's size and position using RegManager.
        /// </summary>
        /// <param name="frm"></param>
        public static void SaveSizeAndPosition(Form frm)
        {
            // Saved as enum and integer strings, so LoadSavedSizeAndPosition can read them back.
            // If the form is closed while minimised or maximised, the saved bounds are those it
            // returns to when restored.
            Rectangle bounds = frm.WindowState == FormWindowState.Normal ? frm.Bounds : frm.RestoreBounds;
            RegManager.Write(RegManager.RegKeyFormHeight, bounds.Height.ToString());
            RegManager.Write(RegManager.RegKeyFormLeft, bounds.Left.ToString());
            RegManager.Write(RegManager.RegKeyFormTop, bounds.Top.ToString());
            RegManager.Write(RegManager.RegKeyFormWidth, bounds.Width.ToString());
            RegManager.Write(RegManager.RegKeyFormWindowState, frm.WindowState.ToString());
        }

        public static void DrawTabCtrlWithHorizontalTabCaptions(object sender, DrawItemEventArgs e, TabControl tabCtrl)
        {
            Graphics g = e.Graphics;
            Brush _textBrush;

            // Get the item from the collection.
            TabPage _tabPage = tabCtrl.TabPages[e.Index];

            // Get the real bounds for the tab rectangle.
            Rectangle _tabBounds = tabCtrl.GetTabRect(e.Index);

            // The Selected flag counts whatever other flags, such as Focus, come with it.
            if ((e.State & DrawItemState.Selected) == DrawItemState.Selected)
            {

                // Draw a different background color, and don't paint a focus rectangle.
                _textBrush = new SolidBrush(Color.Black);
                g.FillRectangle(Brushes.White, e.Bounds);
            }
            else
            {
                _textBrush = new System.Drawing.SolidBrush(Color.AntiqueWhite);
                g.FillRectangle(Brushes.Gray, e.Bounds);
            }

            // Use our own font. Because we CAN.
            Font _tabFont = new Font("Arial", 10f, FontStyle.Bold, GraphicsUnit.Pixel);

            // Draw string. Center the text.
            StringFormat _stringFlags = new StringFormat();
            _stringFlags.Alignment = StringAlignment.Center;
            _stringFlags.LineAlignment = StringAlignment.Center;
            // The text is centred on the whole tab, so an icon drawn afterwards at X+10 may
            // overlap long captions.
            g.DrawString(_tabPage.Text, _tabFont, _textBrush, _tabBounds, _stringFlags);
            _textBrush.Dispose();
            _tabFont.Dispose();
            _stringFlags.Dispose();

            // Image
            if (tabCtrl.TabPages[e.Index].ImageIndex >= 0)
            {
                // An ImageIndex of zero or more requires tabCtrl.ImageList to be set, otherwise
                // this line throws.
                Image _tabImage = tabCtrl.ImageList.Images[tabCtrl.TabPages[e.Index].ImageIndex];
                float imageLeft = _tabBounds.X + 10;
                // Centres the image vertically. For example, a 16-pixel image in a 24-pixel tab at
                // Y=2 is drawn at top 6.
                float imageTop = (_tabBounds.Height - _tabImage.Height) / 2f + _tabBounds.Y;
                e.Graphics.DrawImage(_tabImage, imageLeft, imageTop);
            }
        }

        public static void CentreInParent(Control ctrl)
        {
            // Centres horizontally only, and needs the control to already have a parent.
            ctrl.Left = (ctrl.Parent.Width - ctrl.Width) / 2;
        }

        public static double ScreenMagnification(Form frm)
        {
            Graphics graphics = frm.CreateGraphics();
            try
            {
                // Maps 96, 120, 144 and 192 DPI to 100%, 125%, 150% and 200%. Any other DPI
                // returns 1.0.
                if (graphics.DpiX == 96f)
                {
                    return 1.0;
                }
                else if (graphics.DpiX == 120f)
                {
                    return 1.25;
                }
                else if (graphics.DpiX == 144f)
                {
                    return 1.5;
                }
                else if (graphics.DpiX == 192f)
                {
                    return 2.0;
                }
                else return 1.0;
            }
            finally
            {
                graphics.Dispose();
            }
        }


        /// <summary>
        /// Formatted like MessageBox, but on a 535 pixel width message box with a label at the bottom for a hyperlink
        /// Message is entirely code-defined.
        /// </summary>
        /// <param name="title"></param>
        /// <param name="message"></param>
        /// <param name="x"></param>
        /// <param name="y"></param>
        public static void MessageWithLink(string title, string message, string linkText, string linkURL, int x, int y)
        {
            frmMessageWithWebLink frm = new frmMessageWithWebLink();
            frm.Text = title;
            frm.txtMessage.Text = message;
            frm.linkLabel1.Text = linkText;
            frm.LinkURL = linkURL;
            frm.StartPosition = FormStartPosition.Manual;
            frm.TopMost = true;
            // The position is applied only when x is greater than 0. Otherwise, with Manual start
            // position, the form opens wherever its default location puts it.
            if (x > 0)
            {
                frm.Top = y;
                frm.Left = x;
            }
            // Modal, and TopMost keeps it in front of the host application window.
            frm.ShowDialog();
            frm.Dispose();
        }


    }


}
