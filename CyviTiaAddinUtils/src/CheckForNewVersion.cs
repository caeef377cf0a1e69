/*
 * Decides whether to offer the user a newer release and can probe web reachability. The caller
 * passes the version string found on the web. It is compared first with the last web version
 * stored in the registry and then with the running product version. A Yes/No dialog appears only
 * when the web version is both unseen and newer, and its wording depends on whether the user is an
 * administrator. The web version is then written back to the registry, so the same version is
 * offered at most once. HasInternetConnection stands apart from this flow.
 */
namespace CyviTia.AddinUtils
{
	#region using ...
	using System;
	using System.Linq;
	using System.Text;
	using System.Windows.Forms;

	using System.Linq;
	using System.Text;
	using System.Web.UI;
	using System.Security.Permissions;
	using System.Net;
	using System.IO;

	#endregion using ...

	public static class CheckForNewVersion

	{
		static CheckForNewVersion()
		{

		}

		#region HasInternetConnection ...
		/// <summary>
		/// Returns true only if a response comes back from the fixed host. Any exception from
		/// GetResponse, including a timeout, makes it return false.
		/// </summary>
		public static bool HasInternetConnection()
		{
			//Check whether net connection exists
			System.Uri url = new System.Uri("http://www.vendor.example");
			System.Net.WebRequest request = null;
			System.Net.WebResponse response;
			try
			{
				request = System.Net.WebRequest.Create(url);
				// The timeout is in milliseconds, so the check waits at most about 3 seconds.
				request.Timeout = 3000;
			}
			catch (Exception ex)
			{
				// If Create throws, request stays null and the next block fails on GetResponse,
				// so the method still returns false.
				Log.Error(ex, "", "", false);
			}
			try
			{
				response = request.GetResponse();
				// The response is closed to release the underlying connection. Only success
				// matters here, not the content.
				response.Close();
				request = null;
				return true;
			}
			catch
			{
				return false;
			}

		}
		#endregion HasInternetConnection ...

		#region UserChoosesToGoToDownloadPage ...
		/// <summary>
		/// Returns true only when a dialog was shown and the user clicked Yes. Every other path
		/// returns false.
		/// </summary>
		public static bool UserChoosesToViewDownloadPageHavingBeenAlertedToNewVersion(string  versionCurrentlyOnWeb)
		{
			bool bUserChoosestoview = false;
			string lastVersionNumberFromWeb = RegManager.Read(RegManager.RegKeyLastVersionNumberFromWeb);

			// This is exact string equality with the stored value, so "2.1" and "2.1.0" count as
			// different and lead on to the numeric check.
			if (versionCurrentlyOnWeb != lastVersionNumberFromWeb)
			{
				// Both strings must be in System.Version format, with two to four numeric parts.
				if (WebVersionIsNewer(versionCurrentlyOnWeb, Info.ProductVersion.ToString()))
				{
					//ShowExplanation 
					bUserChoosestoview = UsersResponseHavingBeenShownExplanation(versionCurrentlyOnWeb);
				}

				//Save down the version from the web - happens whether or not local version is superceded
				RegManager.Write(RegManager.RegKeyLastVersionNumberFromWeb, versionCurrentlyOnWeb);
			}

			return bUserChoosestoview;
		}
		#endregion UserChoosesToGoToDownloadPage ...

		#region WebVersionIsNewer ...
		/// <summary>
		/// The comparison is numeric per component, not textual. For example, "1.10" against "1.9"
		/// gives minor 10 &gt; 9 and so true, although a string comparison would rank "1.10" first.
		/// </summary>
		private static bool WebVersionIsNewer(string strWebVersion, string strLocalVersion)
		{
			Version webVersion = new Version(strWebVersion);
			Version localVersion = new Version(strLocalVersion);
			if (webVersion > localVersion) return true;
			else return false;

		}
		#endregion WebVersionIsNewer ...

		#region UsersResponseHavingBeenShownExplanation ...
		/// <summary>
		/// Administrator status changes only the message text and the caption. Clicking Yes returns
		/// true for either kind of user.
		/// </summary>
		private static bool UsersResponseHavingBeenShownExplanation(string currentWebVersion)
		{
			bool bUserChoosestoview = false;
			if (Utils.IsUserAdministrator())
			{
				if (MessageBox.Show(MessageForAdminUser(currentWebVersion), "Get new version?", MessageBoxButtons.YesNo, MessageBoxIcon.Information) == System.Windows.Forms.DialogResult.Yes)
				{
					bUserChoosestoview = true;
				}
			}
			else
			{
				if (MessageBox.Show(MessageForNonAdminUser(currentWebVersion), "Go to Download web page?", MessageBoxButtons.YesNo, MessageBoxIcon.Information) == System.Windows.Forms.DialogResult.Yes)
				{
					bUserChoosestoview = true;
				}

			}

			return bUserChoosestoview;
		}
		#endregion UsersResponseHavingBeenShownExplanation ...

		#region MessageForAdminUser() MessageForNonAdminUser() ...
		private static string MessageForAdminUser(string currentWebVersion)
		{
			// Paragraphs are separated by empty AppendLine calls, which give blank lines in the
			// message box.
			StringBuilder sb = new StringBuilder();

			sb.AppendLine(String.Format("A newer version of {0} is available: {1}.", Info.ProductName, currentWebVersion));
			sb.AppendLine();
			sb.AppendLine("You have version " + Info.ProductVersion.ToString() + ".");
			sb.AppendLine();
			sb.AppendLine(String.Format("If you click Yes you will be taken to the Download page on the {0} web site.", Info.ProductName));
			sb.AppendLine();
			sb.AppendLine("If you choose to do so you will be able to download and install the new version.");
			sb.AppendLine();
			sb.AppendLine("On that web page there is a link to the Version History page where you can see the list of new features, improvements and bug fixes.");

			return sb.ToString();
		}

		/// <summary>
		/// This text differs from the administrator text in one added line, which says installing
		/// needs administrator rights.
		/// </summary>
		private static string MessageForNonAdminUser(string currentWebVersion)
		{
			StringBuilder sb = new StringBuilder();

			sb.AppendLine(String.Format("A newer version of {0} is available: {1}.", Info.ProductName, currentWebVersion));
			sb.AppendLine();
			sb.AppendLine("You have version " + Info.ProductVersion.ToString() + ".");
			sb.AppendLine();
			sb.AppendLine(String.Format("If you click Yes you will be taken to the Download page on the {0} web sit", Info.ProductName));
			sb.AppendLine("It looks as though you do not have administrator rights on this machine so you will not be able to instll the new version unaided.");
			sb.AppendLine();
			sb.AppendLine("However, on that web page there is a link to the Version History page where you can see the list of new features, improvements and bug fixes.");

			return sb.ToString();
		}
		#endregion MessageForAdminUser() MessageForNonAdminUser() ...
	}
}
