/*
 * Tests the search assistant form and EmailFinder.Find against the sample Outlook. The form tests
 * fill in the controls by name, click Find, and read the explorer's last search and view columns.
 * The first form's "In Folder" choice is saved and must come back in the next form and after
 * PfTOptions.ReadFromRegistry. The Find tests count the .eml files left in the Inbox and in the
 * temp folder below it.
 */
using System.Linq;
using System.Windows.Forms;
using Xunit;
using Outlook = Microsoft.Office.Interop.Outlook;

namespace CyviTia.AddinUtils.Tests
{
    public class FinderTests : System.IDisposable
    {
        readonly SampleOutlook outlook = new SampleOutlook();

        public void Dispose() => outlook.Dispose();

        /// <summary>
        /// Searches nested containers too; Single fails if the name is missing or found twice.
        /// </summary>
        static T Control<T>(Form form, string name) where T : Control => (T)form.Controls.Find(name, true).Single();

        /// <summary>
        /// Showing the form runs its Load, and DoEvents handles the messages still waiting before
        /// the test sets controls.
        /// </summary>
        static frmPfTFinder ShownFinder()
        {
            var form = new frmPfTFinder();
            form.Show();
            Application.DoEvents();
            return form;
        }

        /// <summary>
        /// The labels of the active explorer's table-view columns, in display order.
        /// </summary>
        string[] Columns() =>
            ((Outlook.TableView)outlook.App.ActiveExplorer().CurrentView).ViewFields.Cast<Outlook.ViewField>().Select(f => f.ColumnFormat.Label).ToArray();

        [Fact]
        public void SearchAssistantJoinsTheTermsAndSearchesTheExplorer()
        {
            using (var form = ShownFinder())
            {
                Control<TextBox>(form, "txtSearchElement1").Text = "contract";
                // The operator chosen for a term joins it to the next term, so AND1, NOT2 and OR3
                // give "contract AND clause NOT draft OR payment".
                Control<RadioButton>(form, "optAND1").Checked = true;
                Control<TextBox>(form, "txtSearchElement2").Text = "clause";
                Control<RadioButton>(form, "optNOT2").Checked = true;
                Control<TextBox>(form, "txtSearchElement3").Text = "draft";
                Control<RadioButton>(form, "optOR3").Checked = true;
                Control<TextBox>(form, "txtSearchElement4").Text = "payment";
                Control<CheckBox>(form, "chkAddInFolderColumn").Checked = true;
                Control<Button>(form, "btnFind").PerformClick();

                Assert.Equal("contract AND clause NOT draft OR payment", outlook.App.ActiveExplorer().LastSearch);
                // The "In Folder" column is added as the first column.
                Assert.Equal("In Folder", Columns()[0]);
            }
            // Set false in memory so that only a value saved in the registry can make it true
            // again.
            PfTOptions.AddInFolderColumn = false;
            PfTOptions.ReadFromRegistry();
            Assert.True(PfTOptions.AddInFolderColumn);

            using (var form = ShownFinder())
            {
                // The new form opens with the saved choice ticked.
                Assert.True(Control<CheckBox>(form, "chkAddInFolderColumn").Checked);
                Control<TextBox>(form, "txtSearchElement1").Text = "invoice";
                Control<CheckBox>(form, "chkAddInFolderColumn").Checked = false;
                Control<Button>(form, "btnFind").PerformClick();

                Assert.Equal("invoice", outlook.App.ActiveExplorer().LastSearch);
                // Unticking the box removes the column again.
                Assert.DoesNotContain("In Folder", Columns());
            }
        }

        [Fact]
        public void CancelSearchesNothing()
        {
            using (var form = ShownFinder())
            {
                Control<TextBox>(form, "txtSearchElement1").Text = "contract";
                Control<Button>(form, "btnCancel").PerformClick();

                Assert.Equal(DialogResult.Cancel, form.DialogResult);
                // Cancel closes with DialogResult.Cancel and no search is run.
                Assert.Null(outlook.App.ActiveExplorer().LastSearch);
            }
        }

        [Fact]
        public void FindCopiesEveryInboxMailFromTheSenderIntoTheTempFolder()
        {
            // The temp folder sits below the Inbox folder in the sample mailbox.
            var tempFolder = System.IO.Path.Combine("Inbox", "PfT temp folder");

            Assert.True(EmailFinder.Find("jane@example.com", false));
            Assert.True(EmailFinder.Find("jane@example.com", true));

            // After both calls the temp folder holds 2 copies, not 4, and the Inbox keeps all 3
            // files, so the mails are copied, not moved.
            Assert.Equal(2, outlook.Files(tempFolder).Length);
            Assert.Equal(3, outlook.Files("Inbox").Length);
            Assert.Equal("PfT temp folder", EmailFinder.TempFolder.Name);

            using (var dialogs = new Dialogs(DialogResult.OK))
            {
                // With no match, Find returns false and shows one box.
                Assert.False(EmailFinder.Find("nobody@example.com", false));
                Assert.Equal(new[] { ": No matching emails found for nobody@example.com" }, dialogs.Shown);
            }
        }

        // A meeting request from the sender, in the inbox (the search meets it) or in the temp folder (clearing meets it).
        [Theory]
        [InlineData("")]
        [InlineData("PfT temp folder")]
        public void FindCopiesTheSendersMailsPastAMeetingRequest(string meetingFolder)
        {
            // An empty meetingFolder puts the file straight into the Inbox.
            var meeting = System.IO.Path.Combine(outlook.Mailbox, "Inbox", meetingFolder, "02 Meeting request.eml");
            System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(meeting));
            // The text/calendar content makes the item a meeting request and not a mail.
            System.IO.File.WriteAllText(meeting, string.Join("\r\n",
                "From: \"Jane Smith\" <jane@example.com>", "To: \"Bob Jones\" <bob@example.com>", "Subject: Contract review",
                "Date: Tue, 12 Mar 2024 09:00:00 +0000", "MIME-Version: 1.0", "Content-Type: text/calendar; method=REQUEST; charset=utf-8", "",
                "BEGIN:VCALENDAR", "METHOD:REQUEST", "BEGIN:VEVENT", "SUMMARY:Contract review", "DTSTART:20240315T100000Z", "END:VEVENT", "END:VCALENDAR", ""));

            Assert.True(EmailFinder.Find("jane@example.com", true));

            // Either way, the temp folder ends with the same 2 files that the mails alone give.
            Assert.Equal(2, outlook.Files(System.IO.Path.Combine("Inbox", "PfT temp folder")).Length);
        }
    }
}
