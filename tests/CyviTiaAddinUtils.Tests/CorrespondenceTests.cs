/*
 * Tests how emails selected in a sample Outlook mailbox are loaded into the correspondence
 * dataset. Each test selects .eml files in the explorer, runs SelectedCorrespondence.Process and
 * reads the rows back through the dataset's sorted view. PfTOptions and
 * SelectedCorrespondence.dsCorrespondence are static and shared by all tests. So the constructor
 * turns the appended-messages option back on, and Dispose reloads with nothing selected before it
 * disposes the mailbox. Summary text is captured through Dialogs, which answers each message box
 * and records what it showed.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Xunit;
using Outlook = Microsoft.Office.Interop.Outlook;
using Row = CyviTia.AddinUtils.DataSets.Correspondence.MessagesRow;

namespace CyviTia.AddinUtils.Tests
{
    /// <summary>
    /// xUnit makes a new instance for every test, so each test gets its own sample mailbox and runs
    /// between the constructor and Dispose.
    /// </summary>
    public class CorrespondenceTests : IDisposable
    {
        /// <summary>
        /// Owned by this instance and disposed last in Dispose, after the empty reload that still
        /// selects through its explorer.
        /// </summary>
        readonly SampleOutlook outlook = new SampleOutlook();

        // The user's option, which the main form reads from the registry before loading.
        public CorrespondenceTests() => PfTOptions.ProcessAppendedMessages = true;

        // Loading with nothing selected counts no emails again, so that a later test's quoted
        // header without a date is not taken as part of a multi-email load (which asks for a date).
        public void Dispose()
        {
            outlook.App.Select();
            SelectedCorrespondence.Process(new Label(), HTMLMessageSplitter.SplitMethod.ByText);
            // Disposed only after the empty Process call, which goes through this mailbox's
            // explorer.
            outlook.Dispose();
        }

        // What the main form does when shown: load the emails selected in the explorer.
        DataSets.Correspondence Load(params string[] files)
        {
            // Each file name becomes its mail item and all of them are selected together, so
            // passing several names gives a multi-email load.
            outlook.App.Select(files.Select(outlook.Mail).ToArray());
            // A false result from Process fails the test; otherwise the loaded rows are read from
            // the static dsCorrespondence.
            Assert.True(SelectedCorrespondence.Process(new Label(), HTMLMessageSplitter.SplitMethod.ByText));
            return SelectedCorrespondence.dsCorrespondence;
        }

        // An email from Carol into the sample mailbox's Inbox, with the given HTML as its body.
        internal static string Eml(SampleOutlook outlook, string html)
        {
            // Always writes the same file name, so a second call within one test overwrites the
            // first. The headers end in CRLF and a blank line, and the HTML follows as the body.
            File.WriteAllText(Path.Combine(outlook.Mailbox, "Inbox", "06 RE Contract.eml"),
                "From: \"Carol White\" <carol@example.com>\r\nTo: \"Bob Jones\" <bob@example.com>\r\nSubject: RE: Contract\r\n" +
                "Date: Thu, 14 Mar 2024 09:30:00 +0000\r\nMIME-Version: 1.0\r\nContent-Type: text/html; charset=utf-8\r\n\r\n" + html + "\r\n");
            return "06 RE Contract.eml";
        }

        // Carol's reply has a line starting "On " a few lines above the quoted "On ... wrote:" line.
        internal const string ReplyWithAnOnLine = "<html><body>" +
            "<p class=\"MsoNormal\"><span>Jane, Bob,</span></p><p class=\"MsoNormal\"><span>Fine by me.</span></p>" +
            "<p class=\"MsoNormal\"><span>The payment term is agreed.</span></p><p class=\"MsoNormal\"><span>On reflection, the notice period can stay.</span></p>" +
            "<p class=\"MsoNormal\"><span>Carol</span></p>" +
            "<p class=\"MsoNormal\"><span>On Tue, 12 Mar 2024 at 10:15, <a href=\"mailto:jane@example.com\">Jane Smith</a> wrote:</span></p>" +
            "<p class=\"MsoNormal\"><span>Agreed on both points.</span></p></body></html>";

        /// <summary>
        /// Lists the rows in the order of the dataset's sorted view, unwrapping each DataRowView
        /// into its typed row. With SelectedMessagesOnly set, the view holds only the selected
        /// rows.
        /// </summary>
        static List<Row> Sorted(DataSets.Correspondence ds) =>
            ds.SortedMessagesDataView().Cast<DataRowView>().Select(r => (Row)r.Row).ToList();

        /// <summary>
        /// Answers the summary box with OK and joins the text of every box shown, one per line, so
        /// callers can test it with Contains.
        /// </summary>
        static string Summary()
        {
            using (var dialogs = new Dialogs(DialogResult.OK))
            {
                SelectedCorrespondence.ShowSummary();
                return string.Join("\n", dialogs.Shown);
            }
        }

        [Fact]
        public void OneEmailIsSplitIntoItsNewestMessageAndTheQuotedOnesOldestFirst()
        {
            var rows = Sorted(Load("04 RE Contract.eml"));

            Assert.Equal(new[] { "Jane Smith", "Bob Jones", "Jane Smith", "Carol White" }, rows.Select(r => r.From));
            // Numbers follow the sorted order from 1: the oldest quoted message is 1 and the
            // email's own, newest message is 4.
            Assert.Equal(new object[] { 1, 2, 3, 4 }, rows.Select(r => r["Number"]));
            Assert.Equal(new object[] { true, true, true, false }, rows.Select(r => r["Appended"]));
            Assert.Equal(new DateTime(2024, 3, 11, 14, 30, 0), rows[1].SentOn);
            Assert.Equal("Jane Smith", rows[1]._To);
            Assert.Contains("Two points on clause 4", rows[1].PlainTextBody);
            var mail = outlook.Mail("04 RE Contract.eml");
            // The last row is the email's own message, and its date, recipients and subject come
            // from the mail item; they are compared as strings.
            Assert.Equal(new[] { mail.SentOn.ToString(), mail.To, mail.Subject }, new[] { rows[3].SentOn.ToString(), rows[3]._To, rows[3]["Subject"] });
            Assert.Contains("Looks good to me", rows[3].HTMLBody);
            // The quoted text is cut out of the newest message's body and appears only in rows of
            // its own.
            Assert.DoesNotContain("Agreed on both points", rows[3].HTMLBody);
            // HtmlBeforeBody and HtmlAfterBody keep the markup around the body, from the start
            // through the body tag and from the body's end to the closing html tag.
            Assert.Contains("<body", rows[3].HtmlBeforeBody, StringComparison.OrdinalIgnoreCase);
            Assert.EndsWith("</html>", rows[3].HtmlAfterBody, StringComparison.OrdinalIgnoreCase);
        }

        [Fact]
        public void WithoutAppendedMessagesEachEmailIsOneWholeMessage()
        {
            // Turned off only for this test; the next test's constructor turns it back on.
            PfTOptions.ProcessAppendedMessages = false;
            var rows = Sorted(Load("04 RE Contract.eml"));

            // Single fails on more than one row, so the quoted messages must produce no rows when
            // the option is off.
            Assert.Equal("Carol White", rows.Single().From);
            Assert.Contains("Looks good to me", rows[0].HTMLBody);
            Assert.Contains("Agreed on both points", rows[0].HTMLBody);
        }

        [Fact]
        public void AnEmailWhoseHtmlStartsWithItsBodyTagKeepsItsText()
        {
            // The HTML has nothing before its body tag, so the body is found at the very start of
            // the string.
            var rows = Sorted(Load(Eml(outlook, "<body><p>Signed copy attached.</p></body>")));

            Assert.Contains("Signed copy attached.", rows.Single().HTMLBody);
        }

        [Fact]
        public void ALineStartingWithOnAboveAWroteLineStaysInItsMessage()
        {
            var rows = Sorted(Load(Eml(outlook, ReplyWithAnOnLine)));

            // The quoted message is older and sorts first; the reply's line starting "On " must
            // not be taken as the start of the quoted header.
            Assert.Equal(new[] { "Jane Smith", "Carol White" }, rows.Select(r => r.From));
            Assert.Contains("On reflection", rows[1].HTMLBody);
            Assert.DoesNotContain("On reflection", rows[0].HTMLBody);
        }

        [Fact]
        public void SeveralEmailsGiveEveryMessageOnceAndCountTheDuplicates()
        {
            var rows = Sorted(Load("01 Contract.eml", "02 RE Contract.eml", "03 RE Contract.eml", "04 RE Contract.eml"));

            // 01's attachment follows its message; 03's inline image is no attachment.
            Assert.Equal(new[] { "Jane Smith 11 09:00", "Attachment draft-contract.txt", "Bob Jones 11 14:30", "Jane Smith 12 10:15", "Carol White 13 16:45" },
                rows.Select(r => r._To == "Attachment" ? "Attachment " + r["Subject"] : $"{r.From} {r.SentOn:dd HH:mm}"));
            // For an attachment row, PlainTextBody holds the path of the saved file and not the
            // message text.
            Assert.True(File.Exists(rows[1].PlainTextBody));
            Assert.DoesNotContain(rows, r => (bool)r["Appended"]);
            // The four emails hold 1, 2, 3 and 4 messages, 10 in all; 4 distinct ones are kept, so
            // 6 are rejected.
            Assert.Contains("6 of these messages were rejected as duplicates.", Summary());
        }

        [Fact]
        public void SummaryGivesTheCountsAndTheFirstAndLastDates()
        {
            var ds = Load("02 RE Contract.eml", "03 RE Contract.eml", "04 RE Contract.eml");

            var summary = Summary();
            // The three emails hold 2, 3 and 4 messages, 9 in all; 4 are kept, so 5 are rejected.
            foreach (var line in new[] { "3 emails have been processed.", "They included 9 messages.", "5 of these messages were rejected as duplicates.", "This left 4 unique messages." })
                Assert.Contains(line, summary);
            // The oldest message reaches the load only as a quote inside the other emails, so it
            // is the one appended row.
            Assert.Equal("4 messages (1 appended)", ds.CountSummary);
            // The sorted view's first row has the earliest SentOn and LastSortedMessage the
            // latest.
            Assert.Equal(new DateTime(2024, 3, 11, 9, 0, 0), ds.SortedMessagesDataView()[0]["SentOn"]);
            Assert.Equal(new DateTime(2024, 3, 13, 16, 45, 0), ds.LastSortedMessage["SentOn"]);
        }

        [Fact]
        public void DeselectingASenderDeselectsTheirMessages()
        {
            var ds = Load("04 RE Contract.eml");

            // Clears Selected on every row from that sender, here two of the four.
            ds.SetSelectedValueOfMessagesFrom("Jane Smith", false);
            ds.SelectedMessagesOnly = true;
            Assert.Equal(new[] { "Bob Jones", "Carol White" }, Sorted(ds).Select(r => r.From));
            // The check state sums up one sender's rows: none selected gives Unchecked, all
            // selected gives Checked, and a mix gives Indeterminate.
            Assert.Equal(CheckState.Unchecked, ds.SenderSelectionState("Jane Smith"));
            Assert.Equal(CheckState.Checked, ds.SenderSelectionState("Bob Jones"));
            // Message 3 is the later of the sender's two messages, and reselecting it leaves that
            // sender's rows mixed. The number is passed as a string.
            ds.GetMessageRowFromNumber("3").Selected = true;
            Assert.Equal(CheckState.Indeterminate, ds.SenderSelectionState("Jane Smith"));
        }

        [Fact]
        public void AQuotedHeaderWithNoReadableDateIsReported()
        {
            // Cancel answers the date prompt, so the message keeps DateTime.MinValue.
            using (var dialogs = new Dialogs(DialogResult.Cancel))
            {
                // The second email quotes a header whose Sent value is not a date, and because
                // several emails are loaded the load asks for one.
                var ds = Load("04 RE Contract.eml", "05 RE Contract.eml");
                Assert.StartsWith("Enter the date", Assert.Single(dialogs.Shown));
                // The unreadable header is recorded in MinDateMessageInfo for the report.
                Assert.Contains("Sent: Yesterday", Assert.Single(ds.MinDateMessageInfo).MessageHeader);
                Assert.Equal(DateTime.MinValue, ds.Messages.Single(r => r.From == "Carol White" && (bool)r["Appended"]).SentOn);
            }
            // Read after the prompt's Dialogs is disposed; the summary warns because one message
            // kept the minimum date.
            Assert.Contains("WARNING - INVALID DATES", Summary());
        }

        /// <summary>
        /// Builds an Outlook-style quoted header in which only the sender and the Sent text vary.
        /// </summary>
        static string Header(string from, string sent) =>
            $"<p><b>From:</b> {from}<br><b>Sent:</b> {sent}<br><b>To:</b> Bob Jones<br><b>Subject:</b> Contract</p><p>Text</p>";

        [Theory]
        [InlineData("Jane Smith", "12 March 2024 10:15", false)]
        [InlineData("Jane Smith", "12 March 2024 10:16", true)]
        [InlineData("Bob Jones", "12 March 2024 10:15", true)]
        public void AQuotedMessageIsADuplicateWhenItsSenderAndMinuteMatch(string sender, string sent, bool added)
        {
            var ds = new DataSets.Correspondence();
            // The first header is sent at 10:15:40, so a later match is judged against that
            // minute.
            Assert.True(ds.AddMessageRowForAppendedMessageIfNotAlreadyInTable(Header("Jane Smith", "12 March 2024 10:15:40"), 1));
            // The same sender at 10:15 falls in that minute and is rejected; 10:16, or another
            // sender at 10:15, is added.
            Assert.Equal(added, ds.AddMessageRowForAppendedMessageIfNotAlreadyInTable(Header(sender, sent), 2));
            Assert.Equal(added ? 2 : 1, ds.Messages.Count);
        }

        [Fact]
        public void WordPdfAndTextFilesAreSelectedAndExcelAndOutlookFilesAreLeftOut()
        {
            var mail = (Outlook.MailItem)outlook.App.CreateItem(Outlook.OlItemType.olMailItem);
            foreach (var name in new[] { "a.docx", "b.pdf", "c.txt", "d.png", "e.xlsx", "f.msg" })
            {
                File.WriteAllText(Path.Combine(outlook.Mailbox, name), name);
                // Each file is written into the mailbox folder before it is attached, and its text
                // is simply its own name.
                mail.Attachments.Add(Path.Combine(outlook.Mailbox, name));
            }
            Mail.SaveAttachmentsToTempFolderIfRequired(mail);
            var ds = new DataSets.Correspondence();
            ds.AddMessageRowsForEmailMessageAndAttachments(mail, "<p>Files attached</p>");

            // Skip(1) drops the email's own message row, leaving the attachment rows in the order
            // they were added: Word, PDF and text files start selected, while the image, Excel and
            // Outlook files do not.
            Assert.Equal(new[] { true, true, true, false, false, false }, ds.Messages.Skip(1).Select(r => r.Selected));
            Assert.Equal(2, ds.SelectAllEligibleAttachments());
            // Afterwards the image is selected too, while the Excel and Outlook files stay
            // unselected.
            Assert.Equal(new[] { true, true, true, true, false, false }, ds.Messages.Skip(1).Select(r => r.Selected));
        }

        [Fact]
        public void MessagesSortAndNumberBySentOnAndTheViewCanShowOnlyTheSelected()
        {
            var ds = Load("04 RE Contract.eml");

            // Moving the oldest message's date past all the others makes it sort last.
            ds.GetMessageRowFromNumber("1").SentOn = new DateTime(2024, 3, 20); // a date corrected in the grid
            ds.GetMessageRowFromNumber("2").Selected = false;
            ds.SelectedMessagesOnly = true;
            var rows = Sorted(ds);
            Assert.Equal(new[] { "Jane Smith", "Carol White", "Jane Smith" }, rows.Select(r => r.From));
            // The rows are renumbered over all rows, hidden ones included. The deselected message
            // now sorts first and takes 1, so the shown rows are 2, 3 and 4, and the moved message
            // is 4.
            Assert.Equal(new object[] { 2, 3, 4 }, rows.Select(r => r["Number"]));
        }
    }
}
