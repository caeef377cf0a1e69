/*
 * Tests of PrintJust1 mode on sample mails from a fresh copy of the mailbox for each test. A
 * message is trimmed, printed to the Printed folder and then cleaned up. The printed text holds
 * only the newest message, while the stored mail keeps its full body. Two more tests check how a
 * thread splits into sub messages and how mail in a read-only folder prints through a temporary
 * copy in Deleted Items.
 */
using System.IO;
using Xunit;

namespace CyviTia.AddinUtils.Tests
{
    public class PrintNewestMessageTests : System.IDisposable
    {
        /// <summary>
        /// xUnit builds a new class instance for each test, so each test gets its own mailbox copy,
        /// and Dispose deletes that copy and the registry key.
        /// </summary>
        readonly SampleOutlook outlook = new SampleOutlook();

        public void Dispose() => outlook.Dispose();

        [Fact]
        public void OnlyTheNewestMessagePrintsAndTheMailIsRestored()
        {
            var mail = outlook.Mail("03 RE Contract.eml");
            var message = new clsMailMessage(mail, true, "", false, clsMailMessage.Mode.PrintJust1);
            message.TrimMessageForPrintJust1();
            message.PrintJust1(false, 1);
            // CleanUp runs before the asserts, because the stored mail must have its full body
            // back by then.
            message.CleanUp();

            var printed = File.ReadAllText(Assert.Single(outlook.Files("Printed")));
            Assert.Contains("Agreed on both points", printed);
            Assert.DoesNotContain("Two points on clause 4", printed);
            Assert.Contains("Further text has been discarded for printing", printed);
            // The mail is fetched again from the mailbox, so this checks the stored body and not
            // the in-memory object.
            Assert.Contains("Two points on clause 4", outlook.Mail("03 RE Contract.eml").HTMLBody);
        }

        [Fact]
        public void ALineStartingWithOnAboveAWroteLineStaysInTheNewestMessage()
        {
            var mail = outlook.Mail(CorrespondenceTests.Eml(outlook, CorrespondenceTests.ReplyWithAnOnLine));
            var message = new clsMailMessage(mail, true, "", false, clsMailMessage.Mode.PrintJust1);

            // Sub message 0 is the newest one. The line starting with "On reflection" sits above
            // the wrote line, so it must stay in sub message 0 and must not be read as the start
            // of the quoted reply.
            Assert.Equal(2, message.subMessages.Count);
            Assert.Contains("On reflection", message.subMessages[0].BodyHTML);
            Assert.DoesNotContain("On reflection", message.subMessages[1].BodyHTML);
            Assert.Contains("Agreed on both points", message.subMessages[1].BodyHTML);
        }

        [Fact]
        public void MailInAReadOnlyFolderPrintsThroughACopyInDeletedItems()
        {
            // EntryID is read as a file path here, so these bytes let the final assert prove the
            // source mail file was left unchanged.
            var original = File.ReadAllBytes(outlook.Mail("03 RE Contract.eml").EntryID);
            var message = new clsMailMessage(outlook.Mail("03 RE Contract.eml"), false, "", true, clsMailMessage.Mode.PrintJust1);
            message.TrimMessageForPrintJust1();
            // Trimming a read-only mail makes exactly one copy in Deleted Items. Printing works on
            // that copy, and CleanUp must remove it again.
            Assert.Single(outlook.Files("Deleted Items"));
            // With 2 passed, two files are expected in Printed.
            message.PrintJust1(false, 2);
            message.CleanUp();

            Assert.Equal(2, outlook.Files("Printed").Length);
            Assert.DoesNotContain("Two points on clause 4", File.ReadAllText(outlook.Files("Printed")[0]));
            // With false as the second constructor argument, the printed copy carries no discard
            // note, unlike the first test.
            Assert.DoesNotContain("Further text has been discarded", File.ReadAllText(outlook.Files("Printed")[0]));
            Assert.Empty(outlook.Files("Deleted Items"));
            Assert.Equal(original, File.ReadAllBytes(outlook.Mail("03 RE Contract.eml").EntryID));
        }
    }
}
