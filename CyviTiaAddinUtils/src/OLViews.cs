/*
 * Adds or removes a named column in the Outlook table view of the current folder, then saves and
 * reapplies that view. The public methods pass the "In Folder" label to private helpers, which get
 * the view from CurrentTableView and look for the column by scanning field labels with
 * TableViewContains. They then insert or remove the column, and a newly inserted column gets a
 * fixed width. Exceptions are logged, not rethrown. Two other helpers read the default calendar
 * folder's views and the active explorer's view name.
 */
using System;
using System.Diagnostics;
using Microsoft.CSharp.RuntimeBinder;

using Outlook = Microsoft.Office.Interop.Outlook;
using System.Windows.Forms;

namespace CyviTia.AddinUtils
{
    public static class OLViews
    {
        #region Table View Column

        public static void AddInFolderColumnToCurrentTableView()
        {
            // The 1 is the position passed to ViewFields.Insert when the column is missing.
            AddColumnToCurrentView("In Folder", 1);
        }

        public static void RemoveInFolderColumnFromCurrentView()
        {
            RemoveColumnFromCurrentView("In Folder");
        }

        public static Outlook.Views CalendarFolderViews()
        {
            Outlook.NameSpace ns = Info.OutlookApplication.GetNamespace("MAPI");
            Outlook.MAPIFolder folder = ns.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderCalendar);
            // Prints each view's name and its Standard flag for debugging, then returns the same
            // Views collection.
            foreach (Outlook.View view in folder.Views)
            {
                Debug.Print(view.Name + " " + view.Standard.ToString());
            }
            return folder.Views;
        }

        public static string CurrentViewName()
        {
            Outlook.NameSpace ns = Info.OutlookApplication.GetNamespace("MAPI");
            Outlook.Explorer exp = Info.OutlookApplication.ActiveExplorer();
            Outlook.View v = exp.CurrentView;
            return v.Name;
        }

        /// <summary>
        /// Matches on each field's displayed label by exact, case-sensitive string equality; an
        /// empty collection gives false.
        /// </summary>
        private static bool TableViewContains(Outlook.ViewFields oViewFields, string columnName)
        {
            foreach (Outlook.ViewField field in oViewFields)
            {
                Debug.Print(field.ColumnFormat.Label);
                if (field.ColumnFormat.Label==columnName)
                    return true;
            }
            return false;
        }

        private static Outlook.TableView CurrentTableView()
        {
            Outlook.MAPIFolder oFolder = null;
            Outlook.View view = null;
            try
            {
                oFolder = OLUtils.CurrentFolder;
                view = oFolder.CurrentView;
                // Any view that is not a table view, such as a calendar view, yields null.
                if (view is Outlook.TableView)
                {
                    return (Outlook.TableView)view;
                }
                return null;
            }
            catch (Exception ex)
            {
                Log.Error(ex, "", "", false);
                return null;
            }
        }

        private static void AddColumnToCurrentView(string columnName, int index)
        {
            // Lets pending window messages be processed before the current folder's view is read.
            Application.DoEvents();
            Outlook.TableView currentView = CurrentTableView();
            bool tableViewContainsColumn = false;
            try
            {
                // If CurrentTableView returned null, this access throws and the catch below logs
                // it.
                Outlook.ViewFields oViewFields = currentView.ViewFields;
                // This check keeps a second copy of the column from being inserted.
                tableViewContainsColumn = TableViewContains(oViewFields, columnName);
                if (!tableViewContainsColumn)
                {
                    oViewFields.Insert(columnName, index);
                    // The width of 15 is set only on a column that was just inserted; an existing
                    // column keeps its width.
                    SetViewColumnWidth(oViewFields, columnName, 15);
                }
                // Save stores the view definition and Apply shows it in the explorer. Both run
                // even when the column was already present.
                currentView.Save();
                currentView.Apply();
            }
            catch (Exception ex)
            {
                Log.Error(ex, "", "", false);
                return;
            }
        }

        private static void SetViewColumnWidth(Outlook.ViewFields oViewFields, string columnName, int width)
        {
            try
            {
                // Only the first field whose label matches gets the width.
                foreach (Outlook.ViewField field in oViewFields)
                {
                    if (field.ColumnFormat.Label == columnName)
                    {
                        field.ColumnFormat.Width = width;
                        return;
                    }
                }
            }
            catch (Exception ex)
            {
                Log.Error(ex, "", "", false);
                return;
            }
        }

        private static void RemoveColumnFromCurrentView(string columnName)
        {
            Application.DoEvents();
            Outlook.TableView currentView = CurrentTableView();
            bool tableViewContainsColumn = false;
            try
            {
                Outlook.ViewFields oViewFields = currentView.ViewFields;
                tableViewContainsColumn = TableViewContains(oViewFields, columnName);
                if (tableViewContainsColumn)
                {
                    // The label that matched is also passed to Remove as the column to delete.
                    oViewFields.Remove(columnName);
                }
                currentView.Save();
                currentView.Apply();
            }
            catch (Exception ex)
            {
                Log.Error(ex, "", "", false);
                return;
            }
        }

        #endregion

    }
}
