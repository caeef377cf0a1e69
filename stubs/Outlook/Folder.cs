// Stand-in for Microsoft Office Outlook's interop assembly: folders are directories of the mailbox folder, their
// items the .eml and .msg files in them (a meeting request .eml is a MeetingItem); views are kept in memory.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;

namespace Microsoft.Office.Interop.Outlook
{
    public class MAPIFolder
    {
        internal readonly _Application App;
        internal readonly string Dir;

        internal MAPIFolder(_Application app, string dir)
        {
            App = app;
            Dir = dir;
            Directory.CreateDirectory(dir);
        }

        public string Name => Path.GetFileName(Dir);
        public string FullFolderPath => @"\\" + Path.GetFileName(App.Root) + Dir.Substring(App.Root.Length).Replace('/', '\\');
        public Items Items => new Items(Directory.GetFiles(Dir).Where(MailItem.IsItemFile).OrderBy(f => f, StringComparer.Ordinal).Select(f => MeetingItem.IsMeetingRequest(f) ? (object)new MeetingItem(new MailItem(App, f, this)) : new MailItem(App, f, this)));
        public Folders Folders => new Folders(this);
        public Views Views => App.ViewsOf(Dir);
        public View CurrentView => Views.First();
        public OlShowItemCount ShowItemCount { get; set; }
        public void Display() => App.Show(this);

        public OlItemType DefaultItemType
        {
            get
            {
                switch (Dir.Substring(App.Root.Length + 1).Split('/', '\\')[0])
                {
                    case "Calendar": return OlItemType.olAppointmentItem;
                    case "Contacts": return OlItemType.olContactItem;
                    case "Tasks": return OlItemType.olTaskItem;
                    default: return OlItemType.olMailItem;
                }
            }
        }
    }

    public class Folder : MAPIFolder
    {
        internal Folder(_Application app, string dir) : base(app, dir) { }
    }

    public class Folders : IEnumerable
    {
        readonly MAPIFolder parent;
        internal Folders(MAPIFolder parent) { this.parent = parent; }

        /// <summary>Creates the subfolder; its item type is its parent's, whatever Type says.</summary>
        public MAPIFolder Add(string Name, object Type) => new Folder(parent.App, Path.Combine(parent.Dir, Name));

        public IEnumerator GetEnumerator() =>
            Directory.GetDirectories(parent.Dir).OrderBy(d => d, StringComparer.Ordinal).Select(d => new Folder(parent.App, d)).GetEnumerator();
    }

    /// <summary>The items of a folder as they were when Folder.Items was read.</summary>
    public class Items : IEnumerable
    {
        readonly List<object> items;
        string findProperty, findValue;
        int findNext;

        internal Items(IEnumerable<object> items) { this.items = items.ToList(); }

        public int Count => items.Count;
        public object this[object Index] => items[Convert.ToInt32(Index) - 1];
        public IEnumerator GetEnumerator() => items.GetEnumerator();
        public dynamic GetFirst() => items.FirstOrDefault();

        /// <summary>Takes the filter form "[Property]='value'" (quotes in value doubled), compared ignoring case.</summary>
        public dynamic Find(string Filter)
        {
            var m = Regex.Match(Filter, @"^\s*\[(\w+)\]\s*=\s*'((?:[^']|'')*)'\s*$");
            if (!m.Success || typeof(MailItem).GetProperty(m.Groups[1].Value) == null)
                throw new ArgumentException("Cannot parse condition. Error at \"" + Filter + "\".");
            findProperty = m.Groups[1].Value;
            findValue = m.Groups[2].Value.Replace("''", "'");
            findNext = 0;
            return FindNext();
        }

        public dynamic FindNext()
        {
            while (findProperty != null && findNext < items.Count)
            {
                var item = items[findNext++];
                var property = item.GetType().GetProperty(findProperty);
                if (property != null && string.Equals(Convert.ToString(property.GetValue(item)), findValue, StringComparison.OrdinalIgnoreCase)) return item;
            }
            return null;
        }
    }

    public class Views : IEnumerable<View>
    {
        readonly List<View> views;
        internal Views(params View[] views) { this.views = views.ToList(); }
        public IEnumerator<View> GetEnumerator() => views.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class View
    {
        internal View(string name) { Name = name; }
        public string Name { get; }
        public bool Standard => true;
    }

    public class TableView : View
    {
        internal TableView(string name, params string[] columns) : base(name)
        {
            ViewFields = new ViewFields(columns.Select(c => new ViewField(c)));
        }
        public ViewFields ViewFields { get; }
        public void Save() { }
        public void Apply() { }
    }

    public class ViewFields : IEnumerable
    {
        readonly List<ViewField> fields;
        internal ViewFields(IEnumerable<ViewField> fields) { this.fields = fields.ToList(); }
        public IEnumerator GetEnumerator() => fields.GetEnumerator();

        public ViewField Insert(string PropertyName, object Index)
        {
            var field = new ViewField(PropertyName);
            fields.Insert(Math.Min(Math.Max(Convert.ToInt32(Index) - 1, 0), fields.Count), field);
            return field;
        }

        /// <summary>Index is a 1-based position or a column's name.</summary>
        public void Remove(object Index)
        {
            if (Index is string name) fields.RemoveAll(f => f.ColumnFormat.Label == name);
            else fields.RemoveAt(Convert.ToInt32(Index) - 1);
        }
    }

    public class ViewField
    {
        internal ViewField(string label) { ColumnFormat = new ColumnFormat { Label = label, Width = 10 }; }
        public ColumnFormat ColumnFormat { get; }
    }

    public class ColumnFormat
    {
        public string Label { get; set; }
        public int Width { get; set; }
    }
}
