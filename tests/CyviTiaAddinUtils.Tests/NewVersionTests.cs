/*
 * Tests the new-version alert, which offers a download only for a version newer than
 * Info.ProductVersion and not offered before, and records the last version seen in the registry.
 */
using System.Windows.Forms;
using Xunit;

namespace CyviTia.AddinUtils.Tests
{
    public class NewVersionTests : System.IDisposable
    {
        readonly SampleOutlook outlook = new SampleOutlook();

        public void Dispose() => outlook.Dispose();

        [Fact]
        public void NewerVersionIsOfferedOnceAndRemembered()
        {
            // Versions compare by number, so 1.10 is newer than 1.2 even though "1.10" sorts
            // before "1.2" as text.
            Info.ProductVersion = new System.Version(1, 2, 0, 0);
            using (var dialogs = new Dialogs(DialogResult.Yes))
            {
                Assert.True(CheckForNewVersion.UserChoosesToViewDownloadPageHavingBeenAlertedToNewVersion("1.10.0.0"));
                Assert.False(CheckForNewVersion.UserChoosesToViewDownloadPageHavingBeenAlertedToNewVersion("1.10.0.0"));
                // An older version is not offered, but it still becomes the last version recorded.
                Assert.False(CheckForNewVersion.UserChoosesToViewDownloadPageHavingBeenAlertedToNewVersion("1.1.0.0"));

                // The wording of the box depends on whether the user is an administrator.
                Assert.StartsWith(Utils.IsUserAdministrator() ? "Get new version?: " : "Go to Download web page?: ", Assert.Single(dialogs.Shown));
                Assert.Contains("A newer version of " + Info.ProductName + " is available: 1.10.0.0.", dialogs.Shown[0]);
            }
            Assert.Equal("1.1.0.0", RegManager.Read(RegManager.RegKeyLastVersionNumberFromWeb));
        }

        [Fact]
        public void WithoutNetworkThereIsNoInternetConnection()
        {
            // Expects the test machine to have no network.
            Assert.False(CheckForNewVersion.HasInternetConnection());
        }
    }
}
