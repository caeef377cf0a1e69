/*
 * Builds a search string from up to four terms joined by OR, AND or NOT, and runs it as an
 * explorer search when Find is pressed. Typing in a box reveals that box's operator panel, picking
 * an operator reveals and focuses the next box, and each change rebuilds the preview in lblSearch
 * through SetSearchText. The folder-column checkbox is loaded from PfTOptions, and changes are
 * written back to the registry only after the form has first been shown.
 */
using System;
using System.Text;
using System.Windows.Forms;

namespace CyviTia.AddinUtils
{
    public partial class frmPfTFinder : System.Windows.Forms.Form
    {
        /// <summary>
        /// Stays false until the first Shown event, so code that sets Checked before then does not
        /// write options back to the registry.
        /// </summary>
        private bool loaded = false;

        public frmPfTFinder()
        {
            this.InitializeComponent();
            PfTOptions.ReadFromRegistry();
            // Setting Checked here raises chkAddInFolderColumn_CheckedChanged, but loaded is still
            // false, so nothing is written.
            chkAddInFolderColumn.Checked = PfTOptions.AddInFolderColumn;
            DialogResult = DialogResult.Cancel; // this is the default value; it is changed to OK in the btnFind_Click() routine
                            }

        private void frmPfTFinder_Shown(Object sender, EventArgs e)
        {
            // Options are re-read only on the first show; later shows of the same hidden form keep
            // the current checkbox state.
            if (!loaded) {
                PfTOptions.ReadFromRegistry();
                chkAddInFolderColumn.Checked = PfTOptions.AddInFolderColumn;
            }
            loaded = true;
        }


        private void txtSearchElement_TextChanged(Object sender, EventArgs e)
        {
            SetSearchText();
            // Only boxes 1 to 3 have operator panels, so text in box 4 reveals nothing further.
            System.Windows.Forms.TextBox t = (System.Windows.Forms.TextBox)sender;

            if (t == txtSearchElement1) panSearchTerms1.Visible = true;
            if (t == txtSearchElement2) panSearchTerms2.Visible = true;
            if (t == txtSearchElement3) panSearchTerms3.Visible = true;
        }

        private void opt1_CheckedChanged(Object sender, EventArgs e)
        {
            txtSearchElement2.Visible = true;
            txtSearchElement2.Focus();
            SetSearchText();
        }

        private void opt2_CheckedChanged(Object sender, EventArgs e)
        {
            txtSearchElement3.Visible = true;
            txtSearchElement3.Focus();
            SetSearchText();
        }

        private void opt3_CheckedChanged(Object sender, EventArgs e)
        {
            txtSearchElement4.Visible = true;
            txtSearchElement4.Focus();
            SetSearchText();
        }

        /// <summary>
        /// An operator is added only when the next box has text, so an empty box adds nothing. For
        /// example, "cat" with OR and "dog" gives "cat OR dog". Trim removes the spaces left around
        /// a trailing or leading operator.
        /// </summary>
        private void SetSearchText()
        {
            StringBuilder search = new StringBuilder();

            search.Append(txtSearchElement1.Text);

            if ((panSearchTerms1.Visible & txtSearchElement2.Text != string.Empty)) {
                if (optOR1.Checked) search.Append(" OR ");
                if (optAND1.Checked) search.Append(" AND ");
                if (optNOT1.Checked) search.Append(" NOT ");
            }
            if (txtSearchElement2.Visible) {

                search.Append(txtSearchElement2.Text);
            }
            if ((panSearchTerms2.Visible & txtSearchElement3.Text != string.Empty)) {
                if (optOR2.Checked) search.Append(" OR ");
                if (optAND2.Checked) search.Append(" AND ");
                if (optNOT2.Checked) search.Append(" NOT ");
            }
            if (txtSearchElement3.Visible) {

                search.Append(txtSearchElement3.Text);
            }
            if ((panSearchTerms3.Visible & txtSearchElement4.Text != string.Empty)) {
                if (optOR3.Checked) search.Append(" OR ");
                if (optAND3.Checked) search.Append(" AND ");
                if (optNOT3.Checked) search.Append(" NOT ");
            }
            if (txtSearchElement4.Visible) {

                search.Append(txtSearchElement4.Text);
            }

            lblSearch.Text = search.ToString().Trim();
        }

        private void btnFind_Click(object sender, EventArgs e)
        {
            // OK is set before Hide so the caller sees it, and the search runs after the form is
            // hidden.
            DialogResult = DialogResult.OK;
            Hide();
            EmailFinder.ExplorerSearch(lblSearch.Text);
            // Every Find adds or removes the column in the current view to match the checkbox.
            if (chkAddInFolderColumn.Checked) OLViews.AddInFolderColumnToCurrentTableView();
            else OLViews.RemoveInFolderColumnFromCurrentView();
        }

        private void btnHelp_Click(object sender, EventArgs e)
        {
            PfTHelp.ShowWebPage(PfTHelp.WebPage.SearchAssistant3);
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
            Hide();
        }

        private void chkAddInFolderColumn_CheckedChanged(object sender, EventArgs e)
        {
            if (loaded) {
                PfTOptions.AddInFolderColumn = chkAddInFolderColumn.Checked;
                PfTOptions.WriteToRegistry();
            }
        }
    }
}
