/*
 * Tests SelectedCorrespondence.ReportMinDateEvents with two unreadable headers: it shows one box,
 * then opens a draft email to support that lists each header with its email addresses replaced.
 */
using System.Windows.Forms;
using Xunit;
using Outlook = Microsoft.Office.Interop.Outlook;

namespace CyviTia.AddinUtils.Tests
{
    public class MinDateReportTests : System.IDisposable
    {
        readonly SampleOutlook outlook = new SampleOutlook();

        public void Dispose() => outlook.Dispose();

        [Fact]
        public void SupportEmailListsTheHeadersWithAddressesReplacedAndIsDisplayed()
        {
            // A fresh static dataset, so only these two headers are reported.
            SelectedCorrespondence.dsCorrespondence = new DataSets.Correspondence();
            SelectedCorrespondence.dsCorrespondence.MinDateMessageInfo.AddMinDateMessageInfoRow("From: Jane Smith jane@example.com Sent: sometime");
            SelectedCorrespondence.dsCorrespondence.MinDateMessageInfo.AddMinDateMessageInfoRow("From: Bob Jones <bob@example.com> Sent: later");
            using (var dialogs = new Dialogs(DialogResult.OK))
            {
                SelectedCorrespondence.ReportMinDateEvents();
                Assert.StartsWith("PfT could not parse date: ", Assert.Single(dialogs.Shown));
            }

            Assert.Single(outlook.Files("Drafts"));
            var mail = (Outlook.MailItem)outlook.App.ActiveInspector().CurrentItem;
            Assert.Equal("Minimum Date Value in Print For Trial", mail.Subject);
            Assert.Equal(Info.SupportEmailAddress, mail.To);
            // Headers are numbered from 1, and an address is replaced whether or not it is in
            // angle brackets.
            Assert.Contains("Message 2" + System.Environment.NewLine + "From: Bob Jones someone@somewhere.com Sent: later", mail.Body);
            Assert.DoesNotContain("@example.com", mail.Body);
        }
    }
}
