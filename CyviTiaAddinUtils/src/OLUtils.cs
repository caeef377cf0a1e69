/*
 * Static helpers for an Outlook add-in that read the state of the running Outlook instance held in
 * Info.OutlookApplication: the active explorer or inspector, the current folder and view, the open
 * or selected item, and the default folders. Intermediate COM objects obtained inside a method are
 * released with Marshal.ReleaseComObject, while folders, items, selections and Items collections
 * handed back are not released here and belong to the caller. The active window is classified by
 * comparing Information.TypeName of ActiveWindow with "Explorer" and "Inspector" names. Several
 * helpers build on one another: for example, EmailCount calls IsInspectorActive and then
 * SelectedEmailsCount, which uses CurrentFolder and GetSelection. Failures are logged, passed to
 * ErrorHandler.Handle with a fallback value, or left to propagate, depending on the method.
 */
using System;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Microsoft.Office.Interop.Outlook;
using Microsoft.VisualBasic;
using Application = Microsoft.Office.Interop.Outlook.Application;
using Exception = System.Exception;
using View = Microsoft.Office.Interop.Outlook.View;

namespace CyviTia.AddinUtils
{
    public static class OLUtils
    {

        /// <summary>
        /// Reads the folder shown in the active explorer. The finally block releases the explorer
        /// only after the folder reference has been obtained, so the returned folder stays usable
        /// and the caller must release it, as GetCurrentFolderItems and SelectedEmails do. No
        /// exception is caught here, so a failing read reaches the caller.
        /// </summary>
        public static MAPIFolder CurrentFolder
        {
            get
            {
                var explorer = Info.OutlookApplication.ActiveExplorer();
                try
                {
                    return explorer.CurrentFolder;
                }
                finally
                {
                    if (explorer != null)
                        if (Marshal.IsComObject(explorer)) Marshal.ReleaseComObject(explorer);
                }
            }
        }

        /// <summary>
        /// Returns the name of the folder in the active explorer, or an empty string when any step
        /// throws. The exception is logged, and whichever COM objects were obtained are still
        /// released, folder before explorer.
        /// </summary>
        public static string CurrentFolderName()
        {
            Explorer explorer = null;
            MAPIFolder folder = null;
            var currentFolderName = string.Empty;
            try
            {
                explorer = Info.OutlookApplication.ActiveExplorer();
                folder = explorer.CurrentFolder;
                currentFolderName = folder.Name;
            }
            catch (Exception ex)
            {
                Log.Error(ex);
            }
            // These releases sit after the try/catch so that both the success path and the failure
            // path reach them. The null checks cover a step that threw before its variable was
            // assigned.
            if (folder != null)
                if (Marshal.IsComObject(folder)) Marshal.ReleaseComObject(folder);
            if (explorer != null)
                if (Marshal.IsComObject(explorer)) Marshal.ReleaseComObject(explorer);
            return currentFolderName;
        }

        /// <summary>
        /// The view, folder and explorer are released on both paths. If a step fails, the missing
        /// part stays empty in the returned text.
        /// </summary>
        public static string CurrentFolderAndViewName()
        {
            Explorer explorer = null;
            MAPIFolder folder = null;
            View view = null;
            var currentFolderName = string.Empty;
            var currentViewName = string.Empty;
            try
            {
                explorer = Info.OutlookApplication.ActiveExplorer();
                folder = explorer.CurrentFolder;
                currentFolderName = folder.Name;
                view = folder.CurrentView;
                currentViewName = view.Name;
            }
            catch (Exception ex)
            {
                Log.Error(ex);
            }
            if (view != null)
                if (Marshal.IsComObject(view)) Marshal.ReleaseComObject(view);
            if (folder != null)
                if (Marshal.IsComObject(folder)) Marshal.ReleaseComObject(folder);
            if (explorer != null)
                if (Marshal.IsComObject(explorer)) Marshal.ReleaseComObject(explorer);
            // For example, with a folder named "Inbox" and a view named "Compact", this gives
            // "Current folder: Inbox", then a line break, then "Current view: Compact".
            return "Current folder: " + currentFolderName + Environment.NewLine + "Current view: " + currentViewName;
        }

        /// <summary>
        /// Opens the default calendar folder through the folder's own Display call. The folder
        /// object obtained here is not released.
        /// </summary>
        public static void DisplayCalendarFolder()
        {
            var calendarFolder = GetDefaultCalendarFolder();
            calendarFolder.Display();
        }

        /// <summary>
        /// Gets the MAPI namespace, asks it for the default contacts folder and releases the
        /// namespace in finally, after the return value has been computed. The folder itself is
        /// returned unreleased.
        /// </summary>
        public static MAPIFolder GetDefaultContactFolder()
        {
            NameSpace ns = null;
            try
            {
                ns = Info.OutlookApplication.GetNamespace("MAPI");
                return ns.GetDefaultFolder(OlDefaultFolders.olFolderContacts);
            }
            catch (Exception ex)
            {
                // On any failure, the exception goes to ErrorHandler.Handle and the caller
                // receives null instead of a folder.
                ErrorHandler.Handle(ex);
                return null;
            }
            finally
            {
                if (ns != null)
                    if (Marshal.IsComObject(ns)) Marshal.ReleaseComObject(ns);
            }
        }

        /// <summary>
        /// Same namespace pattern as GetDefaultContactFolder, for the default inbox.
        /// </summary>
        public static MAPIFolder GetInboxFolder()
        {
            NameSpace ns = null;
            try
            {
                ns = Info.OutlookApplication.GetNamespace("MAPI");
                return ns.GetDefaultFolder(OlDefaultFolders.olFolderInbox);
            }
            catch (Exception ex)
            {
                ErrorHandler.Handle(ex);
                return null;
            }
            finally
            {
                if (ns != null)
                    if (Marshal.IsComObject(ns)) Marshal.ReleaseComObject(ns);
            }
        }

        /// <summary>
        /// Delegates to GetDefaultFolder, so a failure gives null after ErrorHandler.Handle.
        /// </summary>
        public static MAPIFolder GetDraftsFolder()
        {
            return GetDefaultFolder(OlDefaultFolders.olFolderDrafts);
        }

        /// <summary>
        /// General form of the fixed-folder getters: any OlDefaultFolders value is passed straight
        /// to NameSpace.GetDefaultFolder, and the namespace is released in finally on both the
        /// success and the null-returning failure path.
        /// </summary>
        public static MAPIFolder GetDefaultFolder(OlDefaultFolders olDefault)
        {
            NameSpace ns = null;
            try
            {
                ns = Info.OutlookApplication.GetNamespace("MAPI");
                return ns.GetDefaultFolder(olDefault);
            }
            catch (Exception ex)
            {
                ErrorHandler.Handle(ex);
                return null;
            }
            finally
            {
                if (ns != null)
                    if (Marshal.IsComObject(ns)) Marshal.ReleaseComObject(ns);
            }
        }

        /// <summary>
        /// Same pattern as GetDefaultContactFolder, for the default calendar folder;
        /// DisplayCalendarFolder relies on it.
        /// </summary>
        public static MAPIFolder GetDefaultCalendarFolder()
        {
            NameSpace ns = null;
            try
            {
                ns = Info.OutlookApplication.GetNamespace("MAPI");
                return ns.GetDefaultFolder(OlDefaultFolders.olFolderCalendar);
            }
            catch (Exception ex)
            {
                ErrorHandler.Handle(ex);
                return null;
            }
            finally
            {
                if (ns != null)
                    if (Marshal.IsComObject(ns)) Marshal.ReleaseComObject(ns);
            }
        }

        /// <summary>
        /// Reads DefaultItemType from CurrentFolder and then releases that folder. The nullable
        /// local is always assigned before the cast is reached, and no exception is caught here.
        /// </summary>
        public static OlItemType GetCurrentFolderItemType()
        {
            OlItemType? itemType = null;
            var folder = CurrentFolder;
            itemType = folder.DefaultItemType;
            if (folder != null)
                if (Marshal.IsComObject(folder)) Marshal.ReleaseComObject(folder);
            return (OlItemType)itemType;
        }

        /// <summary>
        /// An open inspector counts as one mail whatever the item's type. Otherwise the number
        /// comes from the explorer selection, and it is 0 unless the current folder's default type
        /// is mail.
        /// </summary>
        public static int EmailCount()
        {
            if (IsInspectorActive())
            {
                return 1;
            }
            else
            {
                return SelectedEmailsCount();
            }
        }

        public static object GetCurrentOutlookItem()
        {
            // With no active window, TypeName returns "Nothing", no case matches, and the method
            // returns null.
            string activeWindowType = Information.TypeName(Info.OutlookApplication.ActiveWindow());

            object item = null;
            switch (activeWindowType)
            {
                case "Inspector":
                case "InspectorClass":
                    item = Info.OutlookApplication.ActiveInspector().CurrentItem;
                    break;
                case "Explorer":
                case "ExplorerClass":
                    // Outlook collections are 1-based, so Selection[1] is the first selected item.
                    // With several items selected, only that one is returned; with none, item
                    // stays null.
                    if (Info.OutlookApplication.ActiveExplorer().Selection.Count > 0)
                    {
                        item = Info.OutlookApplication.ActiveExplorer().Selection[1];
                    }
                    break;
            }
            return item;
        }

        /// <summary>
        /// Returns the current item only when it is an AppointmentItem; any other item type, or no
        /// item at all, gives null.
        /// </summary>
        public static AppointmentItem GetCurrentAppointmentItem()
        {
            var item = GetCurrentOutlookItem();
            if (item is AppointmentItem)
            {
                return item as AppointmentItem;
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// Same type filter as GetCurrentAppointmentItem, for MailItem.
        /// </summary>
        public static MailItem GetCurrentMailItem()
        {
            var item = GetCurrentOutlookItem();
            if (item is MailItem)
            {
                return item as MailItem;
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// Creates a new mail item through the application. It is neither saved nor displayed here.
        /// </summary>
        public static MailItem GetNewMailItem()
        {
            return Info.OutlookApplication.CreateItem(OlItemType.olMailItem);
        }

        /// <summary>
        /// Counts the items of the explorer's current folder through GetCurrentFolderItems.
        /// Exceptions from CurrentFolder are not caught.
        /// </summary>
        public static int CurrentFolderItemCount()
        {
            return GetCurrentFolderItems().Count;
        }

        /// <summary>
        /// Same type filter as GetCurrentAppointmentItem, for ContactItem.
        /// </summary>
        public static ContactItem GetCurrentContactItem()
        {
            var item = GetCurrentOutlookItem();
            if (item is ContactItem)
            {
                return item as ContactItem;
            }
            else
            {
                return null;
            }
        }

        public static bool ThereIsAnItemSelected()
        {

            // True whenever GetCurrentOutlookItem yields something: an inspector's item, or the
            // first item of a non-empty explorer selection.
            var item = GetCurrentOutlookItem();
            if (item == null)
            {
                return false;
            }
            else
            {
                return true;
            }

        }

        /// <summary>
        /// As in GetCurrentOutlookItem, both "Explorer" and "ExplorerClass" are matched here.
        /// </summary>
        public static Selection GetSelection()
        {

           // Only an explorer with a non-empty selection returns its Selection. An inspector, an
           // empty selection or any other window type gives null, so callers never receive an
           // empty Selection.
           string activeWindowType = Information.TypeName(Info.OutlookApplication.ActiveWindow());

            switch (activeWindowType)
            {
                case "Inspector":
                    return null;
                case "Explorer":
                case "ExplorerClass":
                    if (Info.OutlookApplication.ActiveExplorer().Selection.Count > 0)
                    {
                        return Info.OutlookApplication.ActiveExplorer().Selection;
                    }
                    return null;
                default:
                    return null;
            }
        }

        /// <summary>
        /// As in GetCurrentOutlookItem, both "Inspector" and "InspectorClass" count.
        /// </summary>
        public static bool IsInspectorActive()
        {
            
            // Any other type name, including "Nothing" when no window is active, gives false.
            string activeWindowType = Information.TypeName(Info.OutlookApplication.ActiveWindow());

            switch (activeWindowType)
            {
                case "Inspector":
                case "InspectorClass":
                   return true;
                default:
                    return false;
            }
        }

        /// <summary>
        /// The folder is released as soon as its DefaultItemType is read, before the selection is
        /// fetched. The Selection is returned only when the folder's default type is mail, so
        /// selected appointments in a calendar give null.
        /// </summary>
        public static Selection SelectedEmails()
        {
            OlItemType? itemType = null;
            var folder = CurrentFolder;
            itemType = folder.DefaultItemType;
            if (folder != null)
                if (Marshal.IsComObject(folder)) Marshal.ReleaseComObject(folder);
            if (itemType == OlItemType.olMailItem)
            {
                return GetSelection();
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// The inspector is checked first, so an open item returns 1 without touching
        /// CurrentFolder. In a mail folder the result is the count from GetSelection, or 0 when
        /// that returns null; in any other folder it is 0. Any exception is logged and gives 0, and
        /// the finally releases the folder on every return path, including the early ones.
        /// </summary>
        public static int SelectedEmailsCount()
        {
            OlItemType? itemType = null;
            MAPIFolder folder = null;
            try
            {
                if (IsInspectorActive())
                {
                    return 1;
                }
                folder = CurrentFolder;
                itemType = folder.DefaultItemType;
                if (itemType == OlItemType.olMailItem)
                {
                    Selection selection = GetSelection();
                    if (selection == null)
                    {
                        return 0;
                    }
                    return selection.Count;
                }
                return 0;
            }
            catch (Exception ex)
            {
                Log.Error(ex);
                return 0;
            }
            finally
            {
                if (folder != null)
                    if (Marshal.IsComObject(folder)) Marshal.ReleaseComObject(folder);
            }
        }

        /// <summary>
        /// Items is read before the folder is released, and the collection is returned for the
        /// caller to use.
        /// </summary>
        public static Items GetCurrentFolderItems()
        {
            var folder = CurrentFolder;
            Items items = folder.Items;
            if (folder != null)
                if (Marshal.IsComObject(folder)) Marshal.ReleaseComObject(folder);
            return items;
        }

        /// <summary>
        /// A null Info.OutlookApplication and any exception both give true.
        /// CurrentWindowIsInspector follows the same rule, so in those cases both methods report
        /// true at once.
        /// </summary>
        public static bool CurrentWindowIsExplorer()
        {
            try
            {
                if (Info.OutlookApplication == null)
                    return true;
                string activeWindowType = Information.TypeName(Info.OutlookApplication.ActiveWindow());

                if (activeWindowType == "Explorer" || activeWindowType == "ExplorerClass")
                    return true;
                return false;
            }
            catch (Exception ex)
            {
                ErrorHandler.Handle(ex);
                return true;
            }
        }

        /// <summary>
        /// Mirror of CurrentWindowIsExplorer for the two Inspector type names.
        /// </summary>
        public static bool CurrentWindowIsInspector()
        {
            try
            {
                if (Info.OutlookApplication == null)
                    return true;

                string activeWindowType = Information.TypeName(Info.OutlookApplication.ActiveWindow());

                if (activeWindowType == "Inspector" || activeWindowType == "InspectorClass")
                    return true;
                return false;
            }
            catch (Exception ex)
            {
                ErrorHandler.Handle(ex);
                return true;
            }
        }


        /// <summary>
        /// Same selection rules as GetCurrentOutlookItem, with each step guarded. A null
        /// application, a failing read of the inspector's item or of the first selected item, or an
        /// empty selection returns null. Anything else that throws goes to ErrorHandler.Handle and
        /// also gives null, and an unmatched window type leaves outlookItem null.
        /// </summary>
        public static object GetCurrentObjectFromExplorerOrInspector()
        {
            object outlookItem = null;
            try
            {
                if (Info.OutlookApplication == null)
                    return null;
                string activeWindowType = Information.TypeName(Info.OutlookApplication.ActiveWindow());

                switch (activeWindowType)
                {
                    case "Inspector":
                    case "InspectorClass":
                        try
                        {
                            outlookItem = Info.OutlookApplication.ActiveInspector().CurrentItem;
                        }
                        catch (Exception)
                        {
                            return null;
                        }
                        break;
                    case "Explorer":
                    case "ExplorerClass":
                        if (Info.OutlookApplication.ActiveExplorer().Selection.Count > 0)
                        {
                            try
                            {
                                outlookItem = Info.OutlookApplication.ActiveExplorer().Selection[1];
                            }
                            catch (Exception)
                            {
                                return null;
                            }
                        }
                        else
                        {
                            return null;
                        }
                        break;
                }
                
                return outlookItem;
            }
            catch (Exception ex)
            {
                ErrorHandler.Handle(ex);
                return null;
            }
        }

        /// <summary>
        /// Reads the folder straight from ActiveExplorer instead of through CurrentFolder. There is
        /// no catch, so any exception reaches the caller; the folder is released in finally after
        /// the comparison has run.
        /// </summary>
        public static bool CurrentFolderIsForMail()
        {
            MAPIFolder folder = null;
            try
            {
                folder = Info.OutlookApplication.ActiveExplorer().CurrentFolder;
                if (folder.DefaultItemType == OlItemType.olMailItem)
                {
                    return true;
                }
                return false;
            }
            finally
            {
                if (folder != null)
                    if (Marshal.IsComObject(folder)) Marshal.ReleaseComObject(folder);
            }
        }

        /// <summary>
        /// The folder comes from CurrentFolder before the try, so the finally guards only the
        /// DefaultItemType read.
        /// </summary>
        public static bool CurrentFolderIsForCalendar()
        {
            MAPIFolder folder;
            folder = CurrentFolder;
            try
            {
                if (folder.DefaultItemType == OlItemType.olAppointmentItem)
                {
                    return true;
                }
                return false;
            }
            finally
            {
                if (folder != null)
                    if (Marshal.IsComObject(folder)) Marshal.ReleaseComObject(folder);
            }
        }

        /// <summary>
        /// Same shape as CurrentFolderIsForMail, comparing against olContactItem.
        /// </summary>
        public static bool CurrentFolderIsForContacts()
        {
            MAPIFolder folder = null;
            try
            {
                folder = Info.OutlookApplication.ActiveExplorer().CurrentFolder;
                if (folder.DefaultItemType == OlItemType.olContactItem)
                {
                    return true;
                }
                return false;
            }
            finally
            {
                if (folder != null)
                    if (Marshal.IsComObject(folder)) Marshal.ReleaseComObject(folder);
            }
        }

        /// <summary>
        /// Same shape as CurrentFolderIsForMail, comparing against olTaskItem.
        /// </summary>
        public static bool CurrentFolderIsForTasks()
        {
            MAPIFolder folder = null;
            try
            {
                folder = Info.OutlookApplication.ActiveExplorer().CurrentFolder;
                if (folder.DefaultItemType == OlItemType.olTaskItem)
                {
                    return true;
                }
                return false;
            }
            finally
            {
                if (folder != null)
                    if (Marshal.IsComObject(folder)) Marshal.ReleaseComObject(folder);
            }
        }

        /// <summary>
        /// The result depends only on whether an exception occurs. Every normal path returns false,
        /// including the one with no active explorer, while a logged exception returns true. The
        /// view and explorer are released in finally, in reverse order of acquisition.
        /// </summary>
        public static bool CurrentViewIsOutlookToday()
        {
            Explorer explorer = null;
            View view = null;
            try
            {
                explorer = Info.OutlookApplication.ActiveExplorer();
                if (explorer != null)
                {
                    view = explorer.CurrentView;
                    if (string.IsNullOrEmpty(view.ToString()))
                    {
                        return false;
                    }
                }
                return false;
            }
            catch (Exception ex)
            {
                Log.Error(ex);
                return true;
            }
            finally
            {
                if (view != null)
                    if (Marshal.IsComObject(view)) Marshal.ReleaseComObject(view);
                if (explorer != null)
                    if (Marshal.IsComObject(explorer)) Marshal.ReleaseComObject(explorer);
            }
        }

        public static bool IsValidEmailAddress(string emailAddress)
        {
            var match = Regex.Match(emailAddress, @"^[\w\.=-]*@[a-zA-Z0-9][\w\.-]*[a-zA-Z0-9]\.[a-zA-Z][a-zA-Z\.]*[a-zA-Z]$");
            if (match.Success)
            {
                return true;
            }
            else
            {
                return false;
            }
        }
        
        /// <summary>
        /// A null item is not a MailItem and matches none of the type checks, so it gets the "not
        /// recognised" text.
        /// </summary>
        public static bool IsItemMailItem(object item, bool showWarning)
        {
            if (item is MailItem)
            {
                return true;
            }
            else
            {
                string itemType = string.Empty;
                // The checks run in this order and the first match sets the message text.
                if (item is ContactItem) itemType = "The item is a Contact item.";
                else if (item is JournalItem) itemType = "The item is a Journal item";
                else if (item is MeetingItem) itemType = "The item is a Meeting item";
                else if (item is NoteItem) itemType = "The item is a Note item";
                else if (item is PostItem) itemType = "The item is a Post item";
                else if (item is RemoteItem) itemType = "The item is a Remote item";
                else if (item is ReportItem) itemType = "The item is a Report item";
                else if (item is SharingItem) itemType = "The item is a Sharing item";
                else if (item is StorageItem) itemType = "The item is a Storage item";
                else if (item is TaskItem) itemType = "The item is a Task item";
                else if (item is TaskRequestAcceptItem) itemType = "The item is a TaskRequestAccept item";
                else if (item is TaskRequestDeclineItem) itemType = "The item is a TaskRequestDecline item";
                else if (item is TaskRequestItem) itemType = "The item is a TaskRequest item";
                else itemType = "The item is not a recognised Outlook Item type";


                // The message box, titled with Info.ProductName, appears only when showWarning is
                // true; every non-mail item returns false either way.
                if (showWarning)
                {
                    StringBuilder sbMessage = new StringBuilder();
                    sbMessage.AppendLine("The selected item was not recognised as an Outlook Mail item");
                    sbMessage.AppendLine();
                    sbMessage.AppendLine(itemType);
                     System.Windows.Forms.MessageBox.Show(sbMessage.ToString(), Info.ProductName);
                }

                return false;
            }
        }

        /// <summary>
        /// Joins attachment file names with ", " between them. The separator is added while j is
        /// below Count - 1, so with three attachments it follows only the first and second, as in
        /// "a.pdf, b.doc, c.txt". A mail without attachments gives an empty string.
        /// </summary>
        public static string ListOfAttachments(Microsoft.Office.Interop.Outlook.MailItem oMail)
        {
            int j = 0;
            var attachmentCount = oMail.Attachments.Count;
            System.Text.StringBuilder attachList = new System.Text.StringBuilder();
            foreach (Microsoft.Office.Interop.Outlook.Attachment oAttach in oMail.Attachments)
            {
                attachList.Append(oAttach.FileName);
                if (j < attachmentCount - 1)
                {
                    attachList.Append(", ");
                }
                j++;
            }
            return attachList.ToString();
        }

        /// <summary>
        /// Each pass fetches olFolder.Items fresh and deletes its first entry, so the loop ends
        /// only once the live Count reaches 0. An empty folder skips the loop entirely. Items of
        /// any type (mail, meeting request, report) are removed this way.
        /// </summary>
        public static void DeleteAllItemsInFolder(Microsoft.Office.Interop.Outlook.MAPIFolder olFolder)
        {
            Microsoft.Office.Interop.Outlook.Items items = olFolder.Items;

            dynamic item = null;
            while (olFolder.Items.Count > 0)
            {
                // GetFirst returns an untyped object, and holding it as dynamic lets Delete be
                // called late-bound whatever the item type.
                item = olFolder.Items.GetFirst();
                item.Delete();
            }

        }

    }

}
