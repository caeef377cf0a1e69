/*
 * Tests which message boxes ErrorHandler.Handle shows for unknown, date and known errors, and the
 * report email it sends for unknown errors. It also tests when a broken config file is deleted.
 * ErrorHandler.MailItem is static, so Dispose clears it to keep one test's email out of another's
 * report. Dialogs gives answers to the boxes in order and records their text.
 */
using System;
using System.IO;
using System.Windows.Forms;
using Xunit;

namespace CyviTia.AddinUtils.Tests
{
    public class ErrorHandlerTests : IDisposable
    {
        readonly SampleOutlook outlook = new SampleOutlook();

        public void Dispose()
        {
            ErrorHandler.MailItem = null;
            outlook.Dispose();
        }

        /// <summary>
        /// Throws and catches so the exception carries a stack trace, as a real one would.
        /// </summary>
        static Exception Thrown(string message)
        {
            try { throw new InvalidOperationException(message); }
            catch (Exception ex) { return ex; }
        }

        [Fact]
        public void UnknownErrorIsReportedByEmailOnceWhenTheUserAgrees()
        {
            ErrorHandler.MailItem = outlook.Mail("01 Contract.eml");
            // A GUID makes the message unique to this run.
            var ex = Thrown("Unexpected " + Guid.NewGuid());
            using (var dialogs = new Dialogs(DialogResult.Yes))
            {
                ErrorHandler.Handle(ex, "Printing");
                // Handling the same exception twice must show two boxes in all and put only one
                // email in the Outbox.
                ErrorHandler.Handle(ex, "Printing");

                Assert.Equal(2, dialogs.Shown.Count);
                Assert.StartsWith("The was a problem in " + Info.ProductName + ": " + ex.Message, dialogs.Shown[0]);
                Assert.StartsWith("Send copy of email?", dialogs.Shown[1]);
            }
            var sent = Assert.Single(outlook.Files("Outbox"));
            var text = File.ReadAllText(sent);
            // The report goes to the support address, and names the log file and the file of the
            // email set in MailItem.
            Assert.Contains("To: support@addin-vendor.example", text);
            Assert.Contains(Log.FileName, text);
            Assert.Contains("Contract.eml", text);
        }

        [Fact]
        public void DateAndKnownErrorsAreOnlyShownAndNoReportIsOffered()
        {
            // Three answers for three boxes; the last, No, answers the unknown error's box, so no
            // report is sent.
            using (var dialogs = new Dialogs(DialogResult.OK, DialogResult.OK, DialogResult.No))
            {
                // A FormatException carrying the date message gets the date-entry box.
                ErrorHandler.Handle(new FormatException(ErrorHandler.notRecognizedAsDateTime));
                // A message starting this way shows just the product name and the message, with no
                // offer of a report.
                ErrorHandler.Handle(Thrown("Microsoft Exchange is not available. " + Guid.NewGuid()));
                ErrorHandler.Handle(Thrown("Unexpected " + Guid.NewGuid()));

                Assert.StartsWith("ACal: Your entry was not recognised as a valid date or time.", dialogs.Shown[0]);
                Assert.StartsWith(Info.ProductName + ": Microsoft Exchange is not available.", dialogs.Shown[1]);
                Assert.StartsWith("The was a problem in ", dialogs.Shown[2]);
            }
            Assert.Empty(outlook.Files("Outbox"));
        }

        [Theory]
        [InlineData("Outlook.exe.config", false)]
        [InlineData("user.config", true)]
        public void OnlyABrokenUserConfigIsDeletedForARestart(string fileName, bool deleted)
        {
            var path = Path.Combine(outlook.Mailbox, fileName);
            // The appSettings element is never closed, so the file is broken XML.
            File.WriteAllText(path, "<configuration><appSettings></configuration>");
            // The test project does not reference System.Configuration, so the exception is made by name.
            var ex = Activator.CreateInstance(Type.GetType("System.Configuration.ConfigurationErrorsException, System.Configuration, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a"),
                "Configuration system failed to initialize", path, 1);

            // Invoked by reflection with a null target, so the method is static; its bool result
            // must equal whether the file was deleted.
            Assert.Equal(deleted, typeof(ErrorHandler).GetMethod("HandlingConfigErrorRequiresRestart").Invoke(null, new[] { ex }));
            Assert.Equal(deleted, !File.Exists(path));
        }
    }
}
