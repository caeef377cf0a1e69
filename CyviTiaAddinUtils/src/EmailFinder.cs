/*
 * Finds Inbox items whose sender address equals a given address and copies each matching mail item
 * into a subfolder of the Inbox named by tempFolderName, creating that subfolder when absent. Find
 * resolves the Inbox, gets or creates the subfolder, optionally empties it, then walks the matches
 * with Items.Find and FindNext, releasing COM references along the way. The subfolder is stored in
 * a static field exposed through TempFolder, so callers see the folder from the most recent Find.
 * ExplorerSearch runs a separate search in the active explorer.
 */
using System;
using Microsoft.Office.Interop.Outlook;
using System.Windows.Forms;

namespace CyviTia.AddinUtils
{
    public static class EmailFinder
    {
        /// <summary>
        /// Set once in the static constructor; subfolders are matched against it by exact string
        /// equality.
        /// </summary>
        static string tempFolderName;
        static MAPIFolder tempFolder;

        static EmailFinder()
        {
            tempFolderName = "PfT temp folder";
        }

        public static MAPIFolder TempFolder
        {
            get
            {
                return tempFolder;
            }
            set
            {
                tempFolder = value;
            }
        }

        public static bool Find(string emailAddress, bool clearFolder)
        {
            Folder inbox = (Folder)OLUtils.GetInboxFolder();
            Items InboxItems = inbox.Items;
            // Resolved before searching, so the subfolder exists even when no match is found.
            tempFolder = PfTTempFolder(inbox);
            if (clearFolder) OLUtils.DeleteAllItemsInFolder(tempFolder);
            object mail = null;
            try
            {
                // Single quotes are doubled so the address stays inside the quoted filter literal,
                // and null becomes an empty string; for example, O'Neil gives
                // [SenderEmailAddress]='O''Neil'.
                mail = InboxItems.Find("[SenderEmailAddress]='" + (emailAddress ?? "").Replace("'", "''") + "'");
                if (mail == null)
                {
                    MessageBox.Show("No matching emails found for " + emailAddress);
                    return false;
                }
                // Only mail items are copied: a meeting request or report from the sender is skipped.
                if (mail is MailItem) CopyToTempFolder((MailItem)mail, tempFolder);
                // Released here and cleared, so the first pass of the loop does not release it again.
                if (System.Runtime.InteropServices.Marshal.IsComObject(mail)) System.Runtime.InteropServices.Marshal.ReleaseComObject(mail);
                mail = null;

                // FindNext continues from the last Find on this same Items object, so the loop
                // must keep using InboxItems; it stops when FindNext returns null.
                do
                {
                    // Release previous mail, if any
                    if (mail != null) if (System.Runtime.InteropServices.Marshal.IsComObject(mail)) System.Runtime.InteropServices.Marshal.ReleaseComObject(mail);

                    mail = InboxItems.FindNext();
                    if (mail is MailItem)
                    {
                        CopyToTempFolder((MailItem)mail, tempFolder);
                    }
                } while (mail != null);

                return true;
            }
            catch (System.Exception ex)
            {
                // Any failure is logged and reported as false, and items already copied stay in
                // the subfolder.
                Log.Error(ex, "", "", false);
                return false;
            }
            finally
            {
                // clean up
                if (InboxItems != null) if (System.Runtime.InteropServices.Marshal.IsComObject(InboxItems)) System.Runtime.InteropServices.Marshal.ReleaseComObject(InboxItems);
                if (inbox != null) if (System.Runtime.InteropServices.Marshal.IsComObject(inbox)) System.Runtime.InteropServices.Marshal.ReleaseComObject(inbox);
            }
        }

        /// <summary>
        /// Copy creates the duplicate beside the original and Move relocates it, so the Inbox item
        /// itself is left in place.
        /// </summary>
        static void CopyToTempFolder(MailItem olMail, MAPIFolder destinationFolder)
        {
            MailItem copiedMailItem = olMail.Copy();
            object movedMailItem = copiedMailItem.Move(destinationFolder);
            if (System.Runtime.InteropServices.Marshal.IsComObject(movedMailItem)) System.Runtime.InteropServices.Marshal.ReleaseComObject(movedMailItem);
            if (System.Runtime.InteropServices.Marshal.IsComObject(copiedMailItem)) System.Runtime.InteropServices.Marshal.ReleaseComObject(copiedMailItem);
        }

        public static void ExplorerSearch(string searchCriteria)
        {
            var explorer = Info.OutlookApplication.ActiveExplorer();
            var filter = searchCriteria;
            // The criteria string is passed unchanged as the query, scoped to all folders.
            explorer.Search(filter, OlSearchScope.olSearchScopeAllFolders);
        }

        static bool PfTTempFolderExists(MAPIFolder olFolder)
        {
            foreach (MAPIFolder folder in olFolder.Folders)
            {
                if (folder.Name == tempFolderName)
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Returns the first direct subfolder with the matching name; otherwise it adds one set to
        /// show its total item count.
        /// </summary>
        static MAPIFolder PfTTempFolder(MAPIFolder folder)
        {
            foreach (MAPIFolder subfolder in folder.Folders)
            {
                if (subfolder.Name == EmailFinder.tempFolderName)
                {
                    return subfolder;
                }
            }
            MAPIFolder newFolder = folder.Folders.Add(EmailFinder.tempFolderName, System.Type.Missing);
            newFolder.ShowItemCount = OlShowItemCount.olShowTotalItemCount;
            return newFolder;
        }
    }
}
