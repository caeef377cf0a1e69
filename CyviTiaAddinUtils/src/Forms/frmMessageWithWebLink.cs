/*
 * A fixed dialog that shows read-only text with a link under it and an OK button. The link address
 * is held privately and can only be set. A failure to open it is logged, not shown.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;

namespace CyviTia.AddinUtils.Forms
{
    /// <summary>
    /// A 535 pixel wide message box whose message is followed by a link; clicking the link opens
    /// LinkURL with the default program.
    /// </summary>
    public class frmMessageWithWebLink : Form
    {
        /// <summary>
        /// Public, so callers set the message text and link text directly.
        /// </summary>
        public TextBox txtMessage = new TextBox { Multiline = true, ReadOnly = true, BorderStyle = BorderStyle.None, Location = new Point(12, 12), Size = new Size(495, 150) };
        public LinkLabel linkLabel1 = new LinkLabel { AutoSize = true, Location = new Point(12, 172) };
        private Button btnOK = new Button { Text = "OK", DialogResult = DialogResult.OK, Location = new Point(432, 200) };
        /// <summary>
        /// Stays null until LinkURL is set.
        /// </summary>
        private string linkURL;

        public string LinkURL
        {
            set { linkURL = value; }
        }

        public frmMessageWithWebLink()
        {
            ClientSize = new Size(519, 235);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            // Pressing Enter closes the dialog with OK.
            AcceptButton = btnOK;
            // The borderless read-only box takes the form's colour, so its text reads like a
            // label.
            txtMessage.BackColor = BackColor;
            linkLabel1.LinkClicked += linkLabel1_LinkClicked;
            Controls.AddRange(new Control[] { txtMessage, linkLabel1, btnOK });
        }

        private void linkLabel1_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            try
            {
                // Starting a URL through the shell opens it with the registered default program.
                Process.Start(linkURL);
            }
            catch (Exception ex)
            {
                // Errors, including a link that was never set, are only logged with the address.
                Log.Error(ex, "LinkURL: " + linkURL);
            }
        }
    }
}
