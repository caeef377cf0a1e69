// Stand-in for Microsoft Office Outlook's interop assembly (Microsoft.Office.Interop.Outlook): Outlook cannot
// run here. It offers only the members that CyviTia.AddinUtils and PrintForTrial call. A mailbox is a folder on
// disk; its subfolders are Outlook's folders and each .eml or .msg file in one is an item.
// Members for the host program (not Outlook's):
//   new Application(mailboxFolder)          opens the mailbox (creates Inbox, Sent Items, Drafts, Outbox, Deleted Items)
//                                           and writes what Windows and Office hold under HKLM where Outlook runs
//   SetCurrentUser(smtpAddress, name)       the user NameSpace.CurrentUser answers and Send() sends as
//   Select(params MailItem[] items)         the explorer's selection; the explorer becomes the active window
//   Open(MailItem item)                     shows the item in an inspector, which becomes the active window
//   Explorer.LastSearch                     the filter last given to Explorer.Search
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Microsoft.Win32;

namespace Microsoft.Office.Interop.Outlook
{
    public class _Application
    {
        internal readonly string Root;
        internal string UserAddress = "", UserName = "";
        readonly Explorer explorer = new Explorer();
        readonly Dictionary<string, Views> views = new Dictionary<string, Views>();
        Inspector inspector;
        object activeWindow;

        protected _Application(string mailboxFolder)
        {
            Root = Path.GetFullPath(mailboxFolder).TrimEnd(Path.DirectorySeparatorChar);
            foreach (var name in new[] { "Inbox", "Sent Items", "Drafts", "Outbox", "Deleted Items" })
                Directory.CreateDirectory(Path.Combine(Root, name));
            explorer.CurrentFolder = Folder("Inbox");
            activeWindow = explorer;
            WriteMachineRegistry();
        }

        // Mono keeps HKLM in the folder MONO_REGISTRY_PATH names, else in /etc/mono/registry (writable by root).
        void WriteMachineRegistry()
        {
            try
            {
                using (var key = Registry.LocalMachine.CreateSubKey(@"Hardware\Description\System\CentralProcessor\0"))
                    key.SetValue("Identifier", "Intel64 Family 6 Model 158 Stepping 10");
                using (var key = Registry.LocalMachine.CreateSubKey(@"Software\Microsoft\Office\" + Version.Split('.')[0] + @".0\Outlook"))
                    key.SetValue("Bitness", "x64");
            }
            catch (UnauthorizedAccessException ex)
            {
                Console.Error.WriteLine("HKLM not written (" + ex.Message + "): Windows and Outlook bitness read as not known.");
            }
        }

        public string Version => "16.0.0.0";
        public Explorer ActiveExplorer() => explorer;
        public Inspector ActiveInspector() => inspector;
        public object ActiveWindow() => activeWindow;
        public NameSpace GetNamespace(string Type) => new NameSpace(this);

        public dynamic CreateItem(OlItemType ItemType)
        {
            if (ItemType != OlItemType.olMailItem) throw new NotSupportedException("The Outlook stand-in creates mail items only.");
            return new MailItem(this);
        }

        public void SetCurrentUser(string smtpAddress, string displayName = null)
        {
            UserAddress = smtpAddress ?? "";
            UserName = displayName ?? UserAddress;
        }

        public void Select(params MailItem[] items)
        {
            explorer.Selection = new Selection(items);
            if (items.Length > 0 && items[0].Parent is MAPIFolder folder) explorer.CurrentFolder = folder;
            activeWindow = explorer;
        }

        public Inspector Open(MailItem item)
        {
            activeWindow = inspector = new Inspector { CurrentItem = item };
            return inspector;
        }

        internal void Show(MAPIFolder folder)
        {
            explorer.CurrentFolder = folder;
            activeWindow = explorer;
        }

        internal Folder Folder(string name) => new Folder(this, Path.Combine(Root, name));

        internal Views ViewsOf(string dir)
        {
            if (!views.TryGetValue(dir, out var v))
                views[dir] = v = new Views(new TableView("Compact", "Importance", "Attachment", "From", "Subject", "Received", "Size"));
            return v;
        }
    }

    public class Application : _Application
    {
        public Application(string mailboxFolder) : base(mailboxFolder) { }
    }

    public class NameSpace
    {
        readonly _Application app;
        internal NameSpace(_Application app) { this.app = app; }

        public Recipient CurrentUser => new Recipient(app.UserName, app.UserAddress, 1);

        public MAPIFolder GetDefaultFolder(OlDefaultFolders FolderType)
        {
            switch (FolderType)
            {
                case OlDefaultFolders.olFolderInbox: return app.Folder("Inbox");
                case OlDefaultFolders.olFolderSentMail: return app.Folder("Sent Items");
                case OlDefaultFolders.olFolderDrafts: return app.Folder("Drafts");
                case OlDefaultFolders.olFolderDeletedItems: return app.Folder("Deleted Items");
                case OlDefaultFolders.olFolderCalendar: return app.Folder("Calendar");
                default: return app.Folder("Contacts");
            }
        }
    }

    public class Explorer
    {
        public MAPIFolder CurrentFolder { get; internal set; }
        public dynamic CurrentView => CurrentFolder.CurrentView;
        public Selection Selection { get; internal set; } = new Selection(new MailItem[0]);
        public string LastSearch { get; private set; }
        public void Search(string Query, OlSearchScope SearchScope) => LastSearch = Query;
    }

    public class Inspector
    {
        public object CurrentItem { get; internal set; }
    }

    public class Selection : IEnumerable
    {
        readonly List<object> items;
        internal Selection(IEnumerable<object> items) { this.items = items.ToList(); }
        public int Count => items.Count;
        public object this[object Index] => items[Convert.ToInt32(Index) - 1];
        public IEnumerator GetEnumerator() => items.GetEnumerator();
    }

    public class Recipient
    {
        internal readonly int Type; // 1 To, 2 CC, 3 BCC
        internal Recipient(string name, string address, int type)
        {
            Address = address ?? "";
            Name = string.IsNullOrEmpty(name) ? Address : name;
            Type = type;
        }
        public string Name { get; }
        public string Address { get; }
        public AddressEntry AddressEntry => new AddressEntry { Address = Address };
        public bool Resolve() => true;
    }

    public class Recipients
    {
        readonly List<Recipient> list;
        internal Recipients(List<Recipient> list) { this.list = list; }
        public Recipient this[object Index] => list[Convert.ToInt32(Index) - 1];
    }

    public class AddressEntry
    {
        public string Address { get; internal set; }
        public OlAddressEntryUserType AddressEntryUserType => OlAddressEntryUserType.olSmtpAddressEntry;
        public ExchangeUser GetExchangeUser() => null;
    }

    public class ExchangeUser
    {
        public string Address { get; }
        public OlAddressEntryUserType AddressEntryUserType => OlAddressEntryUserType.olExchangeUserAddressEntry;
        public string PrimarySmtpAddress { get; }
    }

    /// <summary>A meeting request: an .eml file with a text/calendar part whose METHOD is REQUEST.</summary>
    public class MeetingItem
    {
        readonly MailItem message;
        internal MeetingItem(MailItem message) { this.message = message; }

        internal static bool IsMeetingRequest(string file) =>
            file.EndsWith(".eml", StringComparison.OrdinalIgnoreCase)
            && System.Text.RegularExpressions.Regex.IsMatch(File.ReadAllText(file), @"(?ims)^Content-Type:\s*text/calendar\b.*^METHOD:REQUEST\s*$");

        public string Subject => message.Subject;
        public string SenderEmailAddress => message.SenderEmailAddress;
        public void Delete() => message.Delete();
    }
    public class AppointmentItem { }
    public class ContactItem { }
    public class JournalItem { }
    public class NoteItem { }
    public class PostItem { }
    public class RemoteItem { }
    public class ReportItem { }
    public class SharingItem { }
    public class StorageItem { }
    public class TaskItem { }
    public class TaskRequestAcceptItem { }
    public class TaskRequestDeclineItem { }
    public class TaskRequestItem { }

    public enum OlDefaultFolders { olFolderDeletedItems, olFolderSentMail, olFolderInbox, olFolderCalendar, olFolderContacts, olFolderDrafts }
    public enum OlItemType { olMailItem, olAppointmentItem, olContactItem, olTaskItem }
    public enum OlBodyFormat { olFormatPlain, olFormatHTML }
    public enum OlSaveAsType { olHTML }
    public enum OlAttachmentType { olByValue }
    public enum OlSearchScope { olSearchScopeAllFolders }
    public enum OlShowItemCount { olShowTotalItemCount }
    public enum OlAddressEntryUserType { olExchangeUserAddressEntry, olSmtpAddressEntry }
}
