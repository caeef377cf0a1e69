// Test helpers: the host's sample mailbox, copied to a temp folder and opened with the Outlook stand-in as the
// library's Outlook, and answers to the message boxes the library shows.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Microsoft.VisualBasic.ApplicationServices;
using Microsoft.Win32;
using Xunit;
using Outlook = Microsoft.Office.Interop.Outlook;

// The library keeps Outlook, the log and the error state in static fields, and forms belong to one thread.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace CyviTia.AddinUtils.Tests
{
    sealed class SampleOutlook : IDisposable
    {
        public readonly string Mailbox = Path.Combine(Path.GetTempPath(), "pft-" + Path.GetRandomFileName());
        public readonly Outlook.Application App;

        public SampleOutlook()
        {
            var source = AppDomain.CurrentDomain.BaseDirectory;
            while (!Directory.Exists(Path.Combine(source, "stubs", "Host", "Mailbox"))) source = Path.GetDirectoryName(source);
            source = Path.Combine(source, "stubs", "Host", "Mailbox");
            foreach (var file in Directory.GetFiles(source, "*", SearchOption.AllDirectories))
            {
                var copy = Mailbox + file.Substring(source.Length);
                Directory.CreateDirectory(Path.GetDirectoryName(copy));
                File.Copy(file, copy);
            }
            App = new Outlook.Application(Mailbox);
            App.SetCurrentUser("bob@example.com", "Bob Jones");
            AddinUtils.Init(App, new AssemblyInfo(typeof(SampleOutlook).Assembly));
        }

        public Outlook.MailItem Mail(string folderAndFile) =>
            App.GetNamespace("MAPI").GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox).Items.Cast<Outlook.MailItem>()
                .Concat(App.GetNamespace("MAPI").GetDefaultFolder(Outlook.OlDefaultFolders.olFolderSentMail).Items.Cast<Outlook.MailItem>())
                .Single(m => m.EntryID.EndsWith(folderAndFile));

        public string[] Files(string folder) =>
            Directory.Exists(Path.Combine(Mailbox, folder)) ? Directory.GetFiles(Path.Combine(Mailbox, folder)) : new string[0];

        public void Dispose()
        {
            Directory.Delete(Mailbox, true);
            Registry.CurrentUser.DeleteSubKeyTree(@"Software\" + Info.CompanyName + @"\" + Info.ProductName, false);
        }
    }

    /// <summary>
    /// While in use, answers each message box in turn (the last answer repeats) and notes its caption and text.
    /// </summary>
    sealed class Dialogs : IDisposable
    {
        public readonly List<string> Shown = new List<string>();
        readonly Timer timer = new Timer { Interval = 50 };

        public Dialogs(params DialogResult[] answers)
        {
            var next = new Queue<DialogResult>(answers);
            timer.Tick += (s, e) =>
            {
                var box = Application.OpenForms.Cast<Form>().LastOrDefault(f => f.Modal && f.Visible);
                if (box == null) return;
                var text = box.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance)?.GetValue(box);
                Shown.Add(box.Text + ": " + text);
                box.DialogResult = next.Count > 1 ? next.Dequeue() : next.Peek();
            };
            timer.Start();
        }

        public void Dispose() => timer.Dispose();
    }
}
