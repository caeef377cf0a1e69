/*
 * Two tests check static library state. The first saves PfTOptions to a per-user registry key
 * named from Info.CompanyName and Info.ProductName, changes the values in memory, reads them back
 * and expects the saved values to return. The second builds one HTML mail in a temporary mailbox
 * and checks that TrimMessageForPrintJust1 keeps the reply and drops the text after it. Each test
 * removes what it created in a finally block, even when an assert fails.
 */
using System.IO;
using System.Reflection;
using CyviTia.AddinUtils.DataSets;
using Microsoft.Win32;
using Xunit;
using Outlook = Microsoft.Office.Interop.Outlook;

namespace CyviTia.AddinUtils.Tests
{
    public class OptionsAndTrimmingTests
    {
        [Fact]
        public void OptionsWrittenToTheRegistryReadBack()
        {
            // These names pick the registry key that WriteToRegistry uses and the finally block
            // deletes, so they must be set before anything is written.
            Info.CompanyName = "CyviTia";
            Info.ProductName = "PfTOptionsTest";
            try
            {
                PfTOptions.CheckForDuplicatesBeforeAddingMessage = true;
                PfTOptions.HeaderWord = "Exhibit";
                PfTOptions.SelectedCSVFilter = PfTOptions.CSVFilter.SelectedMessagesWithoutAttachments;
                PfTOptions.UserDefinedTitle = null;
                PfTOptions.WriteToRegistry();
                PfTOptions.CheckForDuplicatesBeforeAddingMessage = false;
                // Every value is changed after the write, so the asserts can pass only if
                // ReadFromRegistry replaces them.
                PfTOptions.HeaderWord = PfTOptions.UserDefinedTitle = "changed";
                PfTOptions.SelectedCSVFilter = PfTOptions.CSVFilter.None;

                PfTOptions.ReadFromRegistry();

                Assert.True(PfTOptions.CheckForDuplicatesBeforeAddingMessage);
                Assert.Equal("Exhibit", PfTOptions.HeaderWord);
                Assert.Equal(PfTOptions.CSVFilter.SelectedMessagesWithoutAttachments, PfTOptions.SelectedCSVFilter);
                // The title was written as null, so the read gives back an empty string rather
                // than null.
                Assert.Equal("", PfTOptions.UserDefinedTitle);
            }
            finally
            {
                // Passing false makes the delete do nothing if the key is missing, so cleanup
                // cannot hide the real test failure.
                Registry.CurrentUser.DeleteSubKeyTree(@"Software\CyviTia\PfTOptionsTest", false);
            }
        }

        [Fact]
        public void PrintJust1DiscardsFromTheEarliestDiscardPoint()
        {
            DateUtils.Init();
            MessageUtils.Init();
            var mailbox = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
            // Mail.FilesFolderPath lies under Info.AppDataFolderPath, which only Info.Init sets.
            typeof(Info).GetField("appDataFolderPath", BindingFlags.NonPublic | BindingFlags.Static).SetValue(null, mailbox);
            try
            {
                var outlook = new Outlook.Application(mailbox);
                Outlook.MailItem mail = outlook.CreateItem(Outlook.OlItemType.olMailItem);
                // The sign-off paragraph comes before the disclaimer, and both must go, so
                // trimming has to cut from the first marker it finds rather than remove only a
                // single marker.
                mail.HTMLBody = "<html><body><p>Latest reply.</p><p>Sent from my iPhone</p><p>DISCLAIMER: private.</p></body></html>";
                mail.Save();

                var message = new clsMailMessage(mail, false, "", false, clsMailMessage.Mode.PrintJust1);
                message.TrimMessageForPrintJust1();

                Assert.Contains("Latest reply.", message.JustOneMessageHTML);
                Assert.DoesNotContain("iPhone", message.JustOneMessageHTML);
                Assert.DoesNotContain("DISCLAIMER", message.JustOneMessageHTML);
                // The flag must report that text was removed, not only that the HTML was produced.
                Assert.True(message.HasBeenTrimmed);
            }
            finally
            {
                Directory.Delete(mailbox, true);
            }
        }
    }
}
